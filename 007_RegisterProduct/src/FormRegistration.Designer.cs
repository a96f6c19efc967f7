using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;
using System.Drawing;
using RegisterProduct.Galtario.Helpers;

namespace RegisterProduct
{
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    internal class FormRegistration : System.Windows.Forms.Form
    {

        //Form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormRegistration));
            this.PanelBottom = new System.Windows.Forms.Panel();
            this.ButtonHelp = new System.Windows.Forms.Button();
            this.ButtonCancel = new System.Windows.Forms.Button();
            this.ButtonBack = new System.Windows.Forms.Button();
            this.ButtonNext = new System.Windows.Forms.Button();
            this.ButtonFinish = new System.Windows.Forms.Button();
            this.LinkLabelPrivacy = new System.Windows.Forms.LinkLabel();
            this.TabControl1 = new System.Windows.Forms.TabControl();
            this.TabPageProduct = new System.Windows.Forms.TabPage();
            this.FlowLayoutPanel2 = new System.Windows.Forms.FlowLayoutPanel();
            this.RadioButtonCopyrightProductGsqlcmd = new System.Windows.Forms.RadioButton();
            this.RadioButtonCopyrightProductGwebcmd = new System.Windows.Forms.RadioButton();
            this.RadioButtonCopyrightProductMarketDataDownloader = new System.Windows.Forms.RadioButton();
            this.RadioButtonCopyrightProductRealTimeToExcel = new System.Windows.Forms.RadioButton();
            this.RadioButtonCopyrightProductRealTimeToDB = new System.Windows.Forms.RadioButton();
            this.RadioButtonCopyrightProductODataDB = new System.Windows.Forms.RadioButton();
            this.RadioButtonCopyrightProductSaveToDB = new System.Windows.Forms.RadioButton();
            this.TabPageProductCode = new System.Windows.Forms.TabPage();
            this.ComboBoxLanguage = new System.Windows.Forms.ComboBox();
            this.LinkLabelPurchase = new System.Windows.Forms.LinkLabel();
            this.LinkLabelCompareEditions = new System.Windows.Forms.LinkLabel();
            this.FlowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.RadioButtonCopyrightEE = new System.Windows.Forms.RadioButton();
            this.RadioButtonCopyrightSE = new System.Windows.Forms.RadioButton();
            this.RadioButtonCopyrightPE = new System.Windows.Forms.RadioButton();
            this.RadioButtonExpressEdition = new System.Windows.Forms.RadioButton();
            this.LabelCopyrightCheckProductCode = new System.Windows.Forms.Label();
            this.MaskedTextBoxCode = new System.Windows.Forms.MaskedTextBox();
            this.TabPageUserData = new System.Windows.Forms.TabPage();
            this.TableLayoutPanelUserData = new System.Windows.Forms.TableLayoutPanel();
            this.RadioButtonRegisterOnline = new System.Windows.Forms.RadioButton();
            this.RadioButtonRegisterByEmail = new System.Windows.Forms.RadioButton();
            this.LabelFirstName = new System.Windows.Forms.Label();
            this.LabelLastName = new System.Windows.Forms.Label();
            this.LabelEmail = new System.Windows.Forms.Label();
            this.LabelCompany = new System.Windows.Forms.Label();
            this.LabelRole = new System.Windows.Forms.Label();
            this.TextBoxFirstName = new System.Windows.Forms.TextBox();
            this.TextBoxLastName = new System.Windows.Forms.TextBox();
            this.TextBoxEmail = new System.Windows.Forms.TextBox();
            this.TextBoxCompany = new System.Windows.Forms.TextBox();
            this.ListBoxRole = new System.Windows.Forms.ListBox();
            this.LabelState = new System.Windows.Forms.Label();
            this.LabelCountry = new System.Windows.Forms.Label();
            this.TextBoxState = new System.Windows.Forms.TextBox();
            this.TextBoxCountry = new System.Windows.Forms.TextBox();
            this.LabelCopyrightFirstNameSign = new System.Windows.Forms.Label();
            this.LabelCopyrightLastNameSign = new System.Windows.Forms.Label();
            this.LabelCopyrightEmalSign = new System.Windows.Forms.Label();
            this.LabelCopyrightCompanySign = new System.Windows.Forms.Label();
            this.LabelCopyrightCountrySign = new System.Windows.Forms.Label();
            this.CheckBoxAgreement = new System.Windows.Forms.CheckBox();
            this.CheckBoxSubscribe = new System.Windows.Forms.CheckBox();
            this.PanelPage1Top = new System.Windows.Forms.Panel();
            this.LabelPage1Icon = new System.Windows.Forms.Label();
            this.LabelPage1Important = new System.Windows.Forms.Label();
            this.TabPageVerifyData = new System.Windows.Forms.TabPage();
            this.TableLayoutPanelRegMail = new System.Windows.Forms.TableLayoutPanel();
            this.TextBoxRegMailSubject = new System.Windows.Forms.TextBox();
            this.LabelRegMailSubject = new System.Windows.Forms.Label();
            this.LabelRegMailFrom = new System.Windows.Forms.Label();
            this.TextBoxRegMailFrom = new System.Windows.Forms.TextBox();
            this.TextBoxRegMailTo = new System.Windows.Forms.TextBox();
            this.LabelRegMailTo = new System.Windows.Forms.Label();
            this.TextBoxRegMailMessage = new System.Windows.Forms.TextBox();
            this.LabelRegMailMessage = new System.Windows.Forms.Label();
            this.PanelPage2Top = new System.Windows.Forms.Panel();
            this.LabelPage2Icon = new System.Windows.Forms.Label();
            this.LabelPage2Important = new System.Windows.Forms.Label();
            this.TabPageActivationCode = new System.Windows.Forms.TabPage();
            this.TableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.LabelRegistrationCode = new System.Windows.Forms.Label();
            this.TextBoxActivationCode = new System.Windows.Forms.TextBox();
            this.TextBoxRegistrationCode = new System.Windows.Forms.TextBox();
            this.LabelActivationCode = new System.Windows.Forms.Label();
            this.PanelPage3Top = new System.Windows.Forms.Panel();
            this.LabelPage3Icon = new System.Windows.Forms.Label();
            this.LabelPage3Important = new System.Windows.Forms.Label();
            this.TabPageFinish = new System.Windows.Forms.TabPage();
            this.ButtonSetRegistrationForAllUsers = new System.Windows.Forms.Button();
            this.LabelSuccessfulRegistration = new System.Windows.Forms.Label();
            this.LabelCopyrightAbout = new System.Windows.Forms.Label();
            this.LabelCopyrightExpire = new System.Windows.Forms.Label();
            this.PanelBottom.SuspendLayout();
            this.TabControl1.SuspendLayout();
            this.TabPageProduct.SuspendLayout();
            this.FlowLayoutPanel2.SuspendLayout();
            this.TabPageProductCode.SuspendLayout();
            this.FlowLayoutPanel1.SuspendLayout();
            this.TabPageUserData.SuspendLayout();
            this.TableLayoutPanelUserData.SuspendLayout();
            this.PanelPage1Top.SuspendLayout();
            this.TabPageVerifyData.SuspendLayout();
            this.TableLayoutPanelRegMail.SuspendLayout();
            this.PanelPage2Top.SuspendLayout();
            this.TabPageActivationCode.SuspendLayout();
            this.TableLayoutPanel2.SuspendLayout();
            this.PanelPage3Top.SuspendLayout();
            this.TabPageFinish.SuspendLayout();
            this.SuspendLayout();
            //
            //PanelBottom
            //
            this.PanelBottom.BackColor = System.Drawing.Color.Transparent;
            this.PanelBottom.Controls.Add(this.ButtonHelp);
            this.PanelBottom.Controls.Add(this.ButtonCancel);
            this.PanelBottom.Controls.Add(this.ButtonBack);
            this.PanelBottom.Controls.Add(this.ButtonNext);
            this.PanelBottom.Controls.Add(this.ButtonFinish);
            this.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.PanelBottom.Location = new System.Drawing.Point(0, 294);
            this.PanelBottom.Name = "PanelBottom";
            this.PanelBottom.Size = new System.Drawing.Size(494, 38);
            this.PanelBottom.TabIndex = 0;
            //
            //ButtonHelp
            //
            this.ButtonHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonHelp.Location = new System.Drawing.Point(12, 6);
            this.ButtonHelp.Name = "ButtonHelp";
            this.ButtonHelp.Size = new System.Drawing.Size(75, 23);
            this.ButtonHelp.TabIndex = 25;
            this.ButtonHelp.Text = "&Help";
            this.ButtonHelp.UseVisualStyleBackColor = true;
            //
            //ButtonCancel
            //
            this.ButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ButtonCancel.Location = new System.Drawing.Point(149, 6);
            this.ButtonCancel.Name = "ButtonCancel";
            this.ButtonCancel.Size = new System.Drawing.Size(75, 23);
            this.ButtonCancel.TabIndex = 24;
            this.ButtonCancel.Text = "Cancel";
            this.ButtonCancel.UseVisualStyleBackColor = true;
            //
            //ButtonBack
            //
            this.ButtonBack.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonBack.Location = new System.Drawing.Point(236, 6);
            this.ButtonBack.Name = "ButtonBack";
            this.ButtonBack.Size = new System.Drawing.Size(75, 23);
            this.ButtonBack.TabIndex = 23;
            this.ButtonBack.Text = "&Back";
            this.ButtonBack.UseVisualStyleBackColor = true;
            //
            //ButtonNext
            //
            this.ButtonNext.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonNext.Location = new System.Drawing.Point(323, 6);
            this.ButtonNext.Name = "ButtonNext";
            this.ButtonNext.Size = new System.Drawing.Size(75, 23);
            this.ButtonNext.TabIndex = 21;
            this.ButtonNext.Text = "&Next";
            this.ButtonNext.UseVisualStyleBackColor = true;
            //
            //ButtonFinish
            //
            this.ButtonFinish.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonFinish.Location = new System.Drawing.Point(410, 6);
            this.ButtonFinish.Name = "ButtonFinish";
            this.ButtonFinish.Size = new System.Drawing.Size(75, 23);
            this.ButtonFinish.TabIndex = 22;
            this.ButtonFinish.Text = "&Finish";
            this.ButtonFinish.UseVisualStyleBackColor = true;
            //
            //LinkLabelPrivacy
            //
            this.LinkLabelPrivacy.AutoSize = true;
            this.TableLayoutPanelUserData.SetColumnSpan(this.LinkLabelPrivacy, 4);
            this.LinkLabelPrivacy.Dock = System.Windows.Forms.DockStyle.Left;
            this.LinkLabelPrivacy.Location = new System.Drawing.Point(3, 204);
            this.LinkLabelPrivacy.Name = "LinkLabelPrivacy";
            this.LinkLabelPrivacy.Padding = new System.Windows.Forms.Padding(17, 0, 0, 0);
            this.LinkLabelPrivacy.Size = new System.Drawing.Size(166, 21);
            this.LinkLabelPrivacy.TabIndex = 11;
            this.LinkLabelPrivacy.TabStop = true;
            this.LinkLabelPrivacy.Text = "Read online our privacy policy";
            this.LinkLabelPrivacy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //TabControl1
            //
            this.TabControl1.Controls.Add(this.TabPageProduct);
            this.TabControl1.Controls.Add(this.TabPageProductCode);
            this.TabControl1.Controls.Add(this.TabPageUserData);
            this.TabControl1.Controls.Add(this.TabPageVerifyData);
            this.TabControl1.Controls.Add(this.TabPageActivationCode);
            this.TabControl1.Controls.Add(this.TabPageFinish);
            this.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TabControl1.ItemSize = new System.Drawing.Size(62, 10);
            this.TabControl1.Location = new System.Drawing.Point(0, 0);
            this.TabControl1.Name = "TabControl1";
            this.TabControl1.SelectedIndex = 0;
            this.TabControl1.Size = new System.Drawing.Size(494, 294);
            this.TabControl1.TabIndex = 1;
            //
            //TabPageProduct
            //
            this.TabPageProduct.Controls.Add(this.FlowLayoutPanel2);
            this.TabPageProduct.Location = new System.Drawing.Point(4, 14);
            this.TabPageProduct.Name = "TabPageProduct";
            this.TabPageProduct.Padding = new System.Windows.Forms.Padding(3);
            this.TabPageProduct.Size = new System.Drawing.Size(486, 276);
            this.TabPageProduct.TabIndex = 5;
            this.TabPageProduct.Text = "Product";
            this.TabPageProduct.UseVisualStyleBackColor = true;
            //
            //FlowLayoutPanel2
            //
            this.FlowLayoutPanel2.Controls.Add(this.RadioButtonCopyrightProductGsqlcmd);
            this.FlowLayoutPanel2.Controls.Add(this.RadioButtonCopyrightProductGwebcmd);
            this.FlowLayoutPanel2.Controls.Add(this.RadioButtonCopyrightProductMarketDataDownloader);
            this.FlowLayoutPanel2.Controls.Add(this.RadioButtonCopyrightProductRealTimeToExcel);
            this.FlowLayoutPanel2.Controls.Add(this.RadioButtonCopyrightProductRealTimeToDB);
            this.FlowLayoutPanel2.Controls.Add(this.RadioButtonCopyrightProductODataDB);
            this.FlowLayoutPanel2.Controls.Add(this.RadioButtonCopyrightProductSaveToDB);
            this.FlowLayoutPanel2.FlowDirection = System.Windows.Forms.FlowDirection.BottomUp;
            this.FlowLayoutPanel2.Location = new System.Drawing.Point(145, 50);
            this.FlowLayoutPanel2.Name = "FlowLayoutPanel2";
            this.FlowLayoutPanel2.Size = new System.Drawing.Size(269, 171);
            this.FlowLayoutPanel2.TabIndex = 10;
            //
            //RadioButtonCopyrightProductGsqlcmd
            //
            this.RadioButtonCopyrightProductGsqlcmd.AutoSize = true;
            this.RadioButtonCopyrightProductGsqlcmd.Location = new System.Drawing.Point(3, 151);
            this.RadioButtonCopyrightProductGsqlcmd.Name = "RadioButtonCopyrightProductGsqlcmd";
            this.RadioButtonCopyrightProductGsqlcmd.Size = new System.Drawing.Size(64, 17);
            this.RadioButtonCopyrightProductGsqlcmd.TabIndex = 7;
            this.RadioButtonCopyrightProductGsqlcmd.Text = "gsqlcmd";
            this.RadioButtonCopyrightProductGsqlcmd.UseVisualStyleBackColor = true;
            //
            //RadioButtonCopyrightProductGwebcmd
            //
            this.RadioButtonCopyrightProductGwebcmd.AutoSize = true;
            this.RadioButtonCopyrightProductGwebcmd.Location = new System.Drawing.Point(3, 128);
            this.RadioButtonCopyrightProductGwebcmd.Name = "RadioButtonCopyrightProductGwebcmd";
            this.RadioButtonCopyrightProductGwebcmd.Size = new System.Drawing.Size(71, 17);
            this.RadioButtonCopyrightProductGwebcmd.TabIndex = 8;
            this.RadioButtonCopyrightProductGwebcmd.Text = "gwebcmd";
            this.RadioButtonCopyrightProductGwebcmd.UseVisualStyleBackColor = true;
            //
            //RadioButtonCopyrightProductMarketDataDownloader
            //
            this.RadioButtonCopyrightProductMarketDataDownloader.AutoSize = true;
            this.RadioButtonCopyrightProductMarketDataDownloader.Location = new System.Drawing.Point(3, 105);
            this.RadioButtonCopyrightProductMarketDataDownloader.Name = "RadioButtonCopyrightProductMarketDataDownloader";
            this.RadioButtonCopyrightProductMarketDataDownloader.Size = new System.Drawing.Size(144, 17);
            this.RadioButtonCopyrightProductMarketDataDownloader.TabIndex = 10;
            this.RadioButtonCopyrightProductMarketDataDownloader.Text = "Market Data Downloader";
            this.RadioButtonCopyrightProductMarketDataDownloader.UseVisualStyleBackColor = true;
            //
            //RadioButtonCopyrightProductRealTimeToExcel
            //
            this.RadioButtonCopyrightProductRealTimeToExcel.AutoSize = true;
            this.RadioButtonCopyrightProductRealTimeToExcel.Location = new System.Drawing.Point(3, 82);
            this.RadioButtonCopyrightProductRealTimeToExcel.Name = "RadioButtonCopyrightProductRealTimeToExcel";
            this.RadioButtonCopyrightProductRealTimeToExcel.Size = new System.Drawing.Size(109, 17);
            this.RadioButtonCopyrightProductRealTimeToExcel.TabIndex = 4;
            this.RadioButtonCopyrightProductRealTimeToExcel.Text = "RealTimeToExcel";
            this.RadioButtonCopyrightProductRealTimeToExcel.UseVisualStyleBackColor = true;
            //
            //RadioButtonCopyrightProductRealTimeToDB
            //
            this.RadioButtonCopyrightProductRealTimeToDB.AutoSize = true;
            this.RadioButtonCopyrightProductRealTimeToDB.Location = new System.Drawing.Point(3, 59);
            this.RadioButtonCopyrightProductRealTimeToDB.Name = "RadioButtonCopyrightProductRealTimeToDB";
            this.RadioButtonCopyrightProductRealTimeToDB.Size = new System.Drawing.Size(98, 17);
            this.RadioButtonCopyrightProductRealTimeToDB.TabIndex = 6;
            this.RadioButtonCopyrightProductRealTimeToDB.Text = "RealTimeToDB";
            this.RadioButtonCopyrightProductRealTimeToDB.UseVisualStyleBackColor = true;
            //
            //RadioButtonCopyrightProductODataDB
            //
            this.RadioButtonCopyrightProductODataDB.AutoSize = true;
            this.RadioButtonCopyrightProductODataDB.Location = new System.Drawing.Point(3, 36);
            this.RadioButtonCopyrightProductODataDB.Name = "RadioButtonCopyrightProductODataDB";
            this.RadioButtonCopyrightProductODataDB.Size = new System.Drawing.Size(71, 17);
            this.RadioButtonCopyrightProductODataDB.TabIndex = 9;
            this.RadioButtonCopyrightProductODataDB.Text = "ODataDB";
            this.RadioButtonCopyrightProductODataDB.UseVisualStyleBackColor = true;
            //
            //RadioButtonCopyrightProductSaveToDB
            //
            this.RadioButtonCopyrightProductSaveToDB.AutoSize = true;
            this.RadioButtonCopyrightProductSaveToDB.Checked = true;
            this.RadioButtonCopyrightProductSaveToDB.Location = new System.Drawing.Point(3, 13);
            this.RadioButtonCopyrightProductSaveToDB.Name = "RadioButtonCopyrightProductSaveToDB";
            this.RadioButtonCopyrightProductSaveToDB.Size = new System.Drawing.Size(78, 17);
            this.RadioButtonCopyrightProductSaveToDB.TabIndex = 5;
            this.RadioButtonCopyrightProductSaveToDB.TabStop = true;
            this.RadioButtonCopyrightProductSaveToDB.Text = "SaveToDB";
            this.RadioButtonCopyrightProductSaveToDB.UseVisualStyleBackColor = true;
            //
            //TabPageProductCode
            //
            this.TabPageProductCode.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.TabPageProductCode.Controls.Add(this.ComboBoxLanguage);
            this.TabPageProductCode.Controls.Add(this.LinkLabelPurchase);
            this.TabPageProductCode.Controls.Add(this.LinkLabelCompareEditions);
            this.TabPageProductCode.Controls.Add(this.FlowLayoutPanel1);
            this.TabPageProductCode.Controls.Add(this.LabelCopyrightCheckProductCode);
            this.TabPageProductCode.Controls.Add(this.MaskedTextBoxCode);
            this.TabPageProductCode.Location = new System.Drawing.Point(4, 14);
            this.TabPageProductCode.Name = "TabPageProductCode";
            this.TabPageProductCode.Padding = new System.Windows.Forms.Padding(3);
            this.TabPageProductCode.Size = new System.Drawing.Size(486, 276);
            this.TabPageProductCode.TabIndex = 3;
            this.TabPageProductCode.Text = "Product Code";
            //
            //ComboBoxLanguage
            //
            this.ComboBoxLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ComboBoxLanguage.FormattingEnabled = true;
            this.ComboBoxLanguage.Items.AddRange(new object[] {
			"English",
			"French",
			"Italian",
			"Russian"});
            this.ComboBoxLanguage.Location = new System.Drawing.Point(335, 10);
            this.ComboBoxLanguage.Name = "ComboBoxLanguage";
            this.ComboBoxLanguage.Size = new System.Drawing.Size(143, 21);
            this.ComboBoxLanguage.TabIndex = 26;
            //
            //LinkLabelPurchase
            //
            this.LinkLabelPurchase.AutoSize = true;
            this.LinkLabelPurchase.Location = new System.Drawing.Point(112, 221);
            this.LinkLabelPurchase.Name = "LinkLabelPurchase";
            this.LinkLabelPurchase.Size = new System.Drawing.Size(69, 13);
            this.LinkLabelPurchase.TabIndex = 11;
            this.LinkLabelPurchase.TabStop = true;
            this.LinkLabelPurchase.Text = "Purchase {0}";
            //
            //LinkLabelCompareEditions
            //
            this.LinkLabelCompareEditions.AutoSize = true;
            this.LinkLabelCompareEditions.Location = new System.Drawing.Point(112, 198);
            this.LinkLabelCompareEditions.Name = "LinkLabelCompareEditions";
            this.LinkLabelCompareEditions.Size = new System.Drawing.Size(89, 13);
            this.LinkLabelCompareEditions.TabIndex = 10;
            this.LinkLabelCompareEditions.TabStop = true;
            this.LinkLabelCompareEditions.Text = "Compare Editions";
            //
            //FlowLayoutPanel1
            //
            this.FlowLayoutPanel1.Controls.Add(this.RadioButtonCopyrightEE);
            this.FlowLayoutPanel1.Controls.Add(this.RadioButtonCopyrightSE);
            this.FlowLayoutPanel1.Controls.Add(this.RadioButtonCopyrightPE);
            this.FlowLayoutPanel1.Controls.Add(this.RadioButtonExpressEdition);
            this.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.BottomUp;
            this.FlowLayoutPanel1.Location = new System.Drawing.Point(112, 37);
            this.FlowLayoutPanel1.Name = "FlowLayoutPanel1";
            this.FlowLayoutPanel1.Size = new System.Drawing.Size(269, 100);
            this.FlowLayoutPanel1.TabIndex = 9;
            //
            //RadioButtonCopyrightEE
            //
            this.RadioButtonCopyrightEE.AutoSize = true;
            this.RadioButtonCopyrightEE.Location = new System.Drawing.Point(3, 80);
            this.RadioButtonCopyrightEE.Name = "RadioButtonCopyrightEE";
            this.RadioButtonCopyrightEE.Size = new System.Drawing.Size(128, 17);
            this.RadioButtonCopyrightEE.TabIndex = 4;
            this.RadioButtonCopyrightEE.Text = "SaveToDB Enterprise";
            this.RadioButtonCopyrightEE.UseVisualStyleBackColor = true;
            //
            //RadioButtonCopyrightSE
            //
            this.RadioButtonCopyrightSE.AutoSize = true;
            this.RadioButtonCopyrightSE.Location = new System.Drawing.Point(3, 57);
            this.RadioButtonCopyrightSE.Name = "RadioButtonCopyrightSE";
            this.RadioButtonCopyrightSE.Size = new System.Drawing.Size(124, 17);
            this.RadioButtonCopyrightSE.TabIndex = 6;
            this.RadioButtonCopyrightSE.Text = "SaveToDB Standard";
            this.RadioButtonCopyrightSE.UseVisualStyleBackColor = true;
            //
            //RadioButtonCopyrightPE
            //
            this.RadioButtonCopyrightPE.AutoSize = true;
            this.RadioButtonCopyrightPE.Location = new System.Drawing.Point(3, 34);
            this.RadioButtonCopyrightPE.Name = "RadioButtonCopyrightPE";
            this.RadioButtonCopyrightPE.Size = new System.Drawing.Size(122, 17);
            this.RadioButtonCopyrightPE.TabIndex = 5;
            this.RadioButtonCopyrightPE.Text = "SaveToDB Personal";
            this.RadioButtonCopyrightPE.UseVisualStyleBackColor = true;
            //
            //RadioButtonExpressEdition
            //
            this.RadioButtonExpressEdition.AutoSize = true;
            this.RadioButtonExpressEdition.Location = new System.Drawing.Point(3, 11);
            this.RadioButtonExpressEdition.Name = "RadioButtonExpressEdition";
            this.RadioButtonExpressEdition.Size = new System.Drawing.Size(75, 17);
            this.RadioButtonExpressEdition.TabIndex = 3;
            this.RadioButtonExpressEdition.Text = "{0} for free";
            this.RadioButtonExpressEdition.UseVisualStyleBackColor = true;
            //
            //LabelCopyrightCheckProductCode
            //
            this.LabelCopyrightCheckProductCode.AutoSize = true;
            this.LabelCopyrightCheckProductCode.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)(204)
            );
            this.LabelCopyrightCheckProductCode.ForeColor = System.Drawing.Color.Green;
            this.LabelCopyrightCheckProductCode.Location = new System.Drawing.Point(334, 165);
            this.LabelCopyrightCheckProductCode.Name = "LabelCopyrightCheckProductCode";
            this.LabelCopyrightCheckProductCode.Size = new System.Drawing.Size(14, 13);
            this.LabelCopyrightCheckProductCode.TabIndex = 7;
            this.LabelCopyrightCheckProductCode.Text = "√";
            //
            //MaskedTextBoxCode
            //
            this.MaskedTextBoxCode.AsciiOnly = true;
            this.MaskedTextBoxCode.Culture = new System.Globalization.CultureInfo(string.Empty);
            this.MaskedTextBoxCode.Location = new System.Drawing.Point(112, 162);
            this.MaskedTextBoxCode.Mask = ">AAAAA-AAAAA-AAAAA-AAA";
            this.MaskedTextBoxCode.Name = "MaskedTextBoxCode";
            this.MaskedTextBoxCode.PromptChar = ' ';
            this.MaskedTextBoxCode.Size = new System.Drawing.Size(216, 20);
            this.MaskedTextBoxCode.TabIndex = 5;
            //
            //TabPageUserData
            //
            this.TabPageUserData.Controls.Add(this.TableLayoutPanelUserData);
            this.TabPageUserData.Controls.Add(this.PanelPage1Top);
            this.TabPageUserData.Location = new System.Drawing.Point(4, 14);
            this.TabPageUserData.Name = "TabPageUserData";
            this.TabPageUserData.Padding = new System.Windows.Forms.Padding(3);
            this.TabPageUserData.Size = new System.Drawing.Size(486, 276);
            this.TabPageUserData.TabIndex = 0;
            this.TabPageUserData.Text = "User Data";
            this.TabPageUserData.UseVisualStyleBackColor = true;
            //
            //TableLayoutPanelUserData
            //
            this.TableLayoutPanelUserData.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.TableLayoutPanelUserData.ColumnCount = 4;
            this.TableLayoutPanelUserData.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0f));
            this.TableLayoutPanelUserData.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.0f));
            this.TableLayoutPanelUserData.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0f));
            this.TableLayoutPanelUserData.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.0f));
            this.TableLayoutPanelUserData.Controls.Add(this.RadioButtonRegisterOnline, 3, 5);
            this.TableLayoutPanelUserData.Controls.Add(this.RadioButtonRegisterByEmail, 3, 4);
            this.TableLayoutPanelUserData.Controls.Add(this.LabelFirstName, 0, 0);
            this.TableLayoutPanelUserData.Controls.Add(this.LabelLastName, 0, 1);
            this.TableLayoutPanelUserData.Controls.Add(this.LabelEmail, 0, 2);
            this.TableLayoutPanelUserData.Controls.Add(this.LabelCompany, 0, 3);
            this.TableLayoutPanelUserData.Controls.Add(this.LabelRole, 3, 0);
            this.TableLayoutPanelUserData.Controls.Add(this.TextBoxFirstName, 1, 0);
            this.TableLayoutPanelUserData.Controls.Add(this.TextBoxLastName, 1, 1);
            this.TableLayoutPanelUserData.Controls.Add(this.TextBoxEmail, 1, 2);
            this.TableLayoutPanelUserData.Controls.Add(this.TextBoxCompany, 1, 3);
            this.TableLayoutPanelUserData.Controls.Add(this.ListBoxRole, 3, 1);
            this.TableLayoutPanelUserData.Controls.Add(this.LabelState, 0, 5);
            this.TableLayoutPanelUserData.Controls.Add(this.LabelCountry, 0, 4);
            this.TableLayoutPanelUserData.Controls.Add(this.TextBoxState, 1, 5);
            this.TableLayoutPanelUserData.Controls.Add(this.TextBoxCountry, 1, 4);
            this.TableLayoutPanelUserData.Controls.Add(this.LabelCopyrightFirstNameSign, 2, 0);
            this.TableLayoutPanelUserData.Controls.Add(this.LabelCopyrightLastNameSign, 2, 1);
            this.TableLayoutPanelUserData.Controls.Add(this.LabelCopyrightEmalSign, 2, 2);
            this.TableLayoutPanelUserData.Controls.Add(this.LabelCopyrightCompanySign, 2, 3);
            this.TableLayoutPanelUserData.Controls.Add(this.LabelCopyrightCountrySign, 2, 4);
            this.TableLayoutPanelUserData.Controls.Add(this.LinkLabelPrivacy, 0, 8);
            this.TableLayoutPanelUserData.Controls.Add(this.CheckBoxAgreement, 0, 7);
            this.TableLayoutPanelUserData.Controls.Add(this.CheckBoxSubscribe, 0, 6);
            this.TableLayoutPanelUserData.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TableLayoutPanelUserData.Location = new System.Drawing.Point(3, 48);
            this.TableLayoutPanelUserData.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.TableLayoutPanelUserData.Name = "TableLayoutPanelUserData";
            this.TableLayoutPanelUserData.RowCount = 9;
            this.TableLayoutPanelUserData.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanelUserData.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanelUserData.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanelUserData.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanelUserData.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanelUserData.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanelUserData.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0f));
            this.TableLayoutPanelUserData.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanelUserData.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21.0f));
            this.TableLayoutPanelUserData.Size = new System.Drawing.Size(480, 225);
            this.TableLayoutPanelUserData.TabIndex = 1;
            //
            //RadioButtonRegisterOnline
            //
            this.RadioButtonRegisterOnline.Checked = true;
            this.RadioButtonRegisterOnline.Dock = System.Windows.Forms.DockStyle.Left;
            this.RadioButtonRegisterOnline.Location = new System.Drawing.Point(330, 123);
            this.RadioButtonRegisterOnline.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.RadioButtonRegisterOnline.Name = "RadioButtonRegisterOnline";
            this.RadioButtonRegisterOnline.Size = new System.Drawing.Size(147, 20);
            this.RadioButtonRegisterOnline.TabIndex = 8;
            this.RadioButtonRegisterOnline.TabStop = true;
            this.RadioButtonRegisterOnline.Text = "Register online";
            this.RadioButtonRegisterOnline.UseVisualStyleBackColor = true;
            //
            //RadioButtonRegisterByEmail
            //
            this.RadioButtonRegisterByEmail.AutoSize = true;
            this.RadioButtonRegisterByEmail.Dock = System.Windows.Forms.DockStyle.Left;
            this.RadioButtonRegisterByEmail.Location = new System.Drawing.Point(330, 99);
            this.RadioButtonRegisterByEmail.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.RadioButtonRegisterByEmail.Name = "RadioButtonRegisterByEmail";
            this.RadioButtonRegisterByEmail.Size = new System.Drawing.Size(105, 20);
            this.RadioButtonRegisterByEmail.TabIndex = 7;
            this.RadioButtonRegisterByEmail.Text = "Register by email";
            this.RadioButtonRegisterByEmail.UseVisualStyleBackColor = true;
            //
            //LabelFirstName
            //
            this.LabelFirstName.AutoSize = true;
            this.LabelFirstName.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelFirstName.Location = new System.Drawing.Point(3, 0);
            this.LabelFirstName.Name = "LabelFirstName";
            this.LabelFirstName.Size = new System.Drawing.Size(58, 24);
            this.LabelFirstName.TabIndex = 4;
            this.LabelFirstName.Text = "First name:";
            this.LabelFirstName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //LabelLastName
            //
            this.LabelLastName.AutoSize = true;
            this.LabelLastName.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelLastName.Location = new System.Drawing.Point(3, 24);
            this.LabelLastName.Name = "LabelLastName";
            this.LabelLastName.Size = new System.Drawing.Size(59, 24);
            this.LabelLastName.TabIndex = 5;
            this.LabelLastName.Text = "Last name:";
            this.LabelLastName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //LabelEmail
            //
            this.LabelEmail.AutoSize = true;
            this.LabelEmail.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelEmail.Location = new System.Drawing.Point(3, 48);
            this.LabelEmail.Name = "LabelEmail";
            this.LabelEmail.Size = new System.Drawing.Size(75, 24);
            this.LabelEmail.TabIndex = 6;
            this.LabelEmail.Text = "Email address:";
            this.LabelEmail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //LabelCompany
            //
            this.LabelCompany.AutoSize = true;
            this.LabelCompany.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelCompany.Location = new System.Drawing.Point(3, 72);
            this.LabelCompany.Name = "LabelCompany";
            this.LabelCompany.Size = new System.Drawing.Size(54, 25);
            this.LabelCompany.TabIndex = 8;
            this.LabelCompany.Text = "Company:";
            this.LabelCompany.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //LabelRole
            //
            this.LabelRole.AutoSize = true;
            this.LabelRole.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelRole.Location = new System.Drawing.Point(330, 0);
            this.LabelRole.Name = "LabelRole";
            this.LabelRole.Size = new System.Drawing.Size(81, 24);
            this.LabelRole.TabIndex = 9;
            this.LabelRole.Text = "Primary job role:";
            this.LabelRole.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //TextBoxFirstName
            //
            this.TextBoxFirstName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TextBoxFirstName.Location = new System.Drawing.Point(113, 2);
            this.TextBoxFirstName.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.TextBoxFirstName.MaxLength = 50;
            this.TextBoxFirstName.Name = "TextBoxFirstName";
            this.TextBoxFirstName.Size = new System.Drawing.Size(181, 20);
            this.TextBoxFirstName.TabIndex = 0;
            //
            //TextBoxLastName
            //
            this.TextBoxLastName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TextBoxLastName.Location = new System.Drawing.Point(113, 26);
            this.TextBoxLastName.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.TextBoxLastName.MaxLength = 50;
            this.TextBoxLastName.Name = "TextBoxLastName";
            this.TextBoxLastName.Size = new System.Drawing.Size(181, 20);
            this.TextBoxLastName.TabIndex = 1;
            //
            //TextBoxEmail
            //
            this.TextBoxEmail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TextBoxEmail.Location = new System.Drawing.Point(113, 50);
            this.TextBoxEmail.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.TextBoxEmail.MaxLength = 50;
            this.TextBoxEmail.Name = "TextBoxEmail";
            this.TextBoxEmail.Size = new System.Drawing.Size(181, 20);
            this.TextBoxEmail.TabIndex = 2;
            //
            //TextBoxCompany
            //
            this.TextBoxCompany.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TextBoxCompany.Location = new System.Drawing.Point(113, 74);
            this.TextBoxCompany.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.TextBoxCompany.MaxLength = 100;
            this.TextBoxCompany.Name = "TextBoxCompany";
            this.TextBoxCompany.Size = new System.Drawing.Size(181, 20);
            this.TextBoxCompany.TabIndex = 3;
            //
            //ListBoxRole
            //
            this.ListBoxRole.Dock = System.Windows.Forms.DockStyle.Top;
            this.ListBoxRole.FormattingEnabled = true;
            this.ListBoxRole.Location = new System.Drawing.Point(330, 26);
            this.ListBoxRole.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.ListBoxRole.Name = "ListBoxRole";
            this.TableLayoutPanelUserData.SetRowSpan(this.ListBoxRole, 3);
            this.ListBoxRole.Size = new System.Drawing.Size(147, 69);
            this.ListBoxRole.TabIndex = 6;
            //
            //LabelState
            //
            this.LabelState.AutoSize = true;
            this.LabelState.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelState.Location = new System.Drawing.Point(3, 121);
            this.LabelState.Name = "LabelState";
            this.LabelState.Size = new System.Drawing.Size(35, 24);
            this.LabelState.TabIndex = 13;
            this.LabelState.Text = "State:";
            this.LabelState.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //LabelCountry
            //
            this.LabelCountry.AutoSize = true;
            this.LabelCountry.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelCountry.Location = new System.Drawing.Point(3, 97);
            this.LabelCountry.Name = "LabelCountry";
            this.LabelCountry.Size = new System.Drawing.Size(46, 24);
            this.LabelCountry.TabIndex = 15;
            this.LabelCountry.Text = "C&ountry:";
            this.LabelCountry.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //TextBoxState
            //
            this.TextBoxState.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TextBoxState.Location = new System.Drawing.Point(113, 123);
            this.TextBoxState.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.TextBoxState.MaxLength = 100;
            this.TextBoxState.Name = "TextBoxState";
            this.TextBoxState.Size = new System.Drawing.Size(181, 20);
            this.TextBoxState.TabIndex = 5;
            //
            //TextBoxCountry
            //
            this.TextBoxCountry.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TextBoxCountry.Location = new System.Drawing.Point(113, 99);
            this.TextBoxCountry.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.TextBoxCountry.MaxLength = 100;
            this.TextBoxCountry.Name = "TextBoxCountry";
            this.TextBoxCountry.Size = new System.Drawing.Size(181, 20);
            this.TextBoxCountry.TabIndex = 4;
            //
            //LabelCopyrightFirstNameSign
            //
            this.LabelCopyrightFirstNameSign.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.LabelCopyrightFirstNameSign.AutoSize = true;
            this.LabelCopyrightFirstNameSign.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)(204)
            );
            this.LabelCopyrightFirstNameSign.ForeColor = System.Drawing.Color.Red;
            this.LabelCopyrightFirstNameSign.Location = new System.Drawing.Point(298, 0);
            this.LabelCopyrightFirstNameSign.Margin = new System.Windows.Forms.Padding(1, 0, 1, 0);
            this.LabelCopyrightFirstNameSign.Name = "LabelCopyrightFirstNameSign";
            this.LabelCopyrightFirstNameSign.Size = new System.Drawing.Size(13, 24);
            this.LabelCopyrightFirstNameSign.TabIndex = 31;
            this.LabelCopyrightFirstNameSign.Text = "*";
            this.LabelCopyrightFirstNameSign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //LabelCopyrightLastNameSign
            //
            this.LabelCopyrightLastNameSign.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.LabelCopyrightLastNameSign.AutoSize = true;
            this.LabelCopyrightLastNameSign.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)(204)
            );
            this.LabelCopyrightLastNameSign.ForeColor = System.Drawing.Color.Red;
            this.LabelCopyrightLastNameSign.Location = new System.Drawing.Point(298, 24);
            this.LabelCopyrightLastNameSign.Margin = new System.Windows.Forms.Padding(1, 0, 1, 0);
            this.LabelCopyrightLastNameSign.Name = "LabelCopyrightLastNameSign";
            this.LabelCopyrightLastNameSign.Size = new System.Drawing.Size(13, 24);
            this.LabelCopyrightLastNameSign.TabIndex = 32;
            this.LabelCopyrightLastNameSign.Text = "*";
            this.LabelCopyrightLastNameSign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //LabelCopyrightEmalSign
            //
            this.LabelCopyrightEmalSign.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.LabelCopyrightEmalSign.AutoSize = true;
            this.LabelCopyrightEmalSign.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)(204)
            );
            this.LabelCopyrightEmalSign.ForeColor = System.Drawing.Color.Red;
            this.LabelCopyrightEmalSign.Location = new System.Drawing.Point(298, 48);
            this.LabelCopyrightEmalSign.Margin = new System.Windows.Forms.Padding(1, 0, 1, 0);
            this.LabelCopyrightEmalSign.Name = "LabelCopyrightEmalSign";
            this.LabelCopyrightEmalSign.Size = new System.Drawing.Size(13, 24);
            this.LabelCopyrightEmalSign.TabIndex = 33;
            this.LabelCopyrightEmalSign.Text = "*";
            this.LabelCopyrightEmalSign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //LabelCopyrightCompanySign
            //
            this.LabelCopyrightCompanySign.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.LabelCopyrightCompanySign.AutoSize = true;
            this.LabelCopyrightCompanySign.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)(204)
            );
            this.LabelCopyrightCompanySign.ForeColor = System.Drawing.Color.Red;
            this.LabelCopyrightCompanySign.Location = new System.Drawing.Point(298, 72);
            this.LabelCopyrightCompanySign.Margin = new System.Windows.Forms.Padding(1, 0, 1, 0);
            this.LabelCopyrightCompanySign.Name = "LabelCopyrightCompanySign";
            this.LabelCopyrightCompanySign.Size = new System.Drawing.Size(13, 25);
            this.LabelCopyrightCompanySign.TabIndex = 35;
            this.LabelCopyrightCompanySign.Text = "*";
            this.LabelCopyrightCompanySign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //LabelCopyrightCountrySign
            //
            this.LabelCopyrightCountrySign.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.LabelCopyrightCountrySign.AutoSize = true;
            this.LabelCopyrightCountrySign.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)(204)
            );
            this.LabelCopyrightCountrySign.ForeColor = System.Drawing.Color.Red;
            this.LabelCopyrightCountrySign.Location = new System.Drawing.Point(298, 97);
            this.LabelCopyrightCountrySign.Margin = new System.Windows.Forms.Padding(1, 0, 1, 0);
            this.LabelCopyrightCountrySign.Name = "LabelCopyrightCountrySign";
            this.LabelCopyrightCountrySign.Size = new System.Drawing.Size(13, 24);
            this.LabelCopyrightCountrySign.TabIndex = 41;
            this.LabelCopyrightCountrySign.Text = "*";
            this.LabelCopyrightCountrySign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //CheckBoxAgreement
            //
            this.CheckBoxAgreement.AutoSize = true;
            this.TableLayoutPanelUserData.SetColumnSpan(this.CheckBoxAgreement, 4);
            this.CheckBoxAgreement.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.CheckBoxAgreement.Location = new System.Drawing.Point(5, 184);
            this.CheckBoxAgreement.Margin = new System.Windows.Forms.Padding(5, 3, 3, 3);
            this.CheckBoxAgreement.Name = "CheckBoxAgreement";
            this.CheckBoxAgreement.Size = new System.Drawing.Size(472, 17);
            this.CheckBoxAgreement.TabIndex = 10;
            this.CheckBoxAgreement.Text = "I agree to my personal data being stored and processed electronically";
            this.CheckBoxAgreement.UseVisualStyleBackColor = true;
            //
            //CheckBoxSubscribe
            //
            this.CheckBoxSubscribe.AutoSize = true;
            this.TableLayoutPanelUserData.SetColumnSpan(this.CheckBoxSubscribe, 4);
            this.CheckBoxSubscribe.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.CheckBoxSubscribe.Location = new System.Drawing.Point(5, 161);
            this.CheckBoxSubscribe.Margin = new System.Windows.Forms.Padding(5, 3, 3, 3);
            this.CheckBoxSubscribe.Name = "CheckBoxSubscribe";
            this.CheckBoxSubscribe.Size = new System.Drawing.Size(472, 17);
            this.CheckBoxSubscribe.TabIndex = 9;
            this.CheckBoxSubscribe.Text = "I want to receive release news";
            this.CheckBoxSubscribe.UseVisualStyleBackColor = true;
            //
            //PanelPage1Top
            //
            this.PanelPage1Top.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.PanelPage1Top.Controls.Add(this.LabelPage1Icon);
            this.PanelPage1Top.Controls.Add(this.LabelPage1Important);
            this.PanelPage1Top.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelPage1Top.Location = new System.Drawing.Point(3, 3);
            this.PanelPage1Top.Name = "PanelPage1Top";
            this.PanelPage1Top.Size = new System.Drawing.Size(480, 45);
            this.PanelPage1Top.TabIndex = 0;
            //
            //LabelPage1Icon
            //
            this.LabelPage1Icon.Image = ((System.Drawing.Image)(resources.GetObject("LabelPage1Icon.Image")));
            this.LabelPage1Icon.Location = new System.Drawing.Point(3, -3);
            this.LabelPage1Icon.Name = "LabelPage1Icon";
            this.LabelPage1Icon.Size = new System.Drawing.Size(28, 27);
            this.LabelPage1Icon.TabIndex = 0;
            //
            //LabelPage1Important
            //
            this.LabelPage1Important.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.LabelPage1Important.Location = new System.Drawing.Point(30, 3);
            this.LabelPage1Important.Name = "LabelPage1Important";
            this.LabelPage1Important.Size = new System.Drawing.Size(447, 41);
            this.LabelPage1Important.TabIndex = 0;
            this.LabelPage1Important.Text = "A valid email address is required as it is used to send the activation code to you.";
            //
            //TabPageVerifyData
            //
            this.TabPageVerifyData.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.TabPageVerifyData.Controls.Add(this.TableLayoutPanelRegMail);
            this.TabPageVerifyData.Controls.Add(this.PanelPage2Top);
            this.TabPageVerifyData.Location = new System.Drawing.Point(4, 14);
            this.TabPageVerifyData.Name = "TabPageVerifyData";
            this.TabPageVerifyData.Padding = new System.Windows.Forms.Padding(3);
            this.TabPageVerifyData.Size = new System.Drawing.Size(486, 276);
            this.TabPageVerifyData.TabIndex = 1;
            this.TabPageVerifyData.Text = "Verify Data";
            //
            //TableLayoutPanelRegMail
            //
            this.TableLayoutPanelRegMail.ColumnCount = 2;
            this.TableLayoutPanelRegMail.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TableLayoutPanelRegMail.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0f));
            this.TableLayoutPanelRegMail.Controls.Add(this.TextBoxRegMailSubject, 1, 2);
            this.TableLayoutPanelRegMail.Controls.Add(this.LabelRegMailSubject, 0, 2);
            this.TableLayoutPanelRegMail.Controls.Add(this.LabelRegMailFrom, 0, 0);
            this.TableLayoutPanelRegMail.Controls.Add(this.TextBoxRegMailFrom, 1, 0);
            this.TableLayoutPanelRegMail.Controls.Add(this.TextBoxRegMailTo, 1, 1);
            this.TableLayoutPanelRegMail.Controls.Add(this.LabelRegMailTo, 0, 1);
            this.TableLayoutPanelRegMail.Controls.Add(this.TextBoxRegMailMessage, 1, 3);
            this.TableLayoutPanelRegMail.Controls.Add(this.LabelRegMailMessage, 0, 3);
            this.TableLayoutPanelRegMail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TableLayoutPanelRegMail.Location = new System.Drawing.Point(3, 93);
            this.TableLayoutPanelRegMail.Name = "TableLayoutPanelRegMail";
            this.TableLayoutPanelRegMail.RowCount = 5;
            this.TableLayoutPanelRegMail.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanelRegMail.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanelRegMail.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanelRegMail.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanelRegMail.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0f));
            this.TableLayoutPanelRegMail.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0f));
            this.TableLayoutPanelRegMail.Size = new System.Drawing.Size(480, 180);
            this.TableLayoutPanelRegMail.TabIndex = 10;
            //
            //TextBoxRegMailSubject
            //
            this.TextBoxRegMailSubject.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TextBoxRegMailSubject.Location = new System.Drawing.Point(62, 50);
            this.TextBoxRegMailSubject.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.TextBoxRegMailSubject.Name = "TextBoxRegMailSubject";
            this.TextBoxRegMailSubject.ReadOnly = true;
            this.TextBoxRegMailSubject.Size = new System.Drawing.Size(415, 20);
            this.TextBoxRegMailSubject.TabIndex = 13;
            this.TextBoxRegMailSubject.Text = "SaveToDB Registration";
            //
            //LabelRegMailSubject
            //
            this.LabelRegMailSubject.AutoSize = true;
            this.LabelRegMailSubject.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelRegMailSubject.Location = new System.Drawing.Point(3, 51);
            this.LabelRegMailSubject.Margin = new System.Windows.Forms.Padding(3);
            this.LabelRegMailSubject.Name = "LabelRegMailSubject";
            this.LabelRegMailSubject.Size = new System.Drawing.Size(46, 18);
            this.LabelRegMailSubject.TabIndex = 12;
            this.LabelRegMailSubject.Text = "Subject:";
            this.LabelRegMailSubject.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //LabelRegMailFrom
            //
            this.LabelRegMailFrom.AutoSize = true;
            this.LabelRegMailFrom.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelRegMailFrom.Location = new System.Drawing.Point(3, 3);
            this.LabelRegMailFrom.Margin = new System.Windows.Forms.Padding(3);
            this.LabelRegMailFrom.Name = "LabelRegMailFrom";
            this.LabelRegMailFrom.Size = new System.Drawing.Size(33, 18);
            this.LabelRegMailFrom.TabIndex = 11;
            this.LabelRegMailFrom.Text = "From:";
            this.LabelRegMailFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //TextBoxRegMailFrom
            //
            this.TextBoxRegMailFrom.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TextBoxRegMailFrom.Location = new System.Drawing.Point(62, 2);
            this.TextBoxRegMailFrom.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.TextBoxRegMailFrom.Name = "TextBoxRegMailFrom";
            this.TextBoxRegMailFrom.ReadOnly = true;
            this.TextBoxRegMailFrom.Size = new System.Drawing.Size(415, 20);
            this.TextBoxRegMailFrom.TabIndex = 10;
            //
            //TextBoxRegMailTo
            //
            this.TextBoxRegMailTo.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TextBoxRegMailTo.Location = new System.Drawing.Point(62, 26);
            this.TextBoxRegMailTo.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.TextBoxRegMailTo.Name = "TextBoxRegMailTo";
            this.TextBoxRegMailTo.ReadOnly = true;
            this.TextBoxRegMailTo.Size = new System.Drawing.Size(415, 20);
            this.TextBoxRegMailTo.TabIndex = 9;
            this.TextBoxRegMailTo.Text = "reg@vendor.example";
            //
            //LabelRegMailTo
            //
            this.LabelRegMailTo.AutoSize = true;
            this.LabelRegMailTo.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelRegMailTo.Location = new System.Drawing.Point(3, 27);
            this.LabelRegMailTo.Margin = new System.Windows.Forms.Padding(3);
            this.LabelRegMailTo.Name = "LabelRegMailTo";
            this.LabelRegMailTo.Size = new System.Drawing.Size(23, 18);
            this.LabelRegMailTo.TabIndex = 5;
            this.LabelRegMailTo.Text = "To:";
            this.LabelRegMailTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //TextBoxRegMailMessage
            //
            this.TextBoxRegMailMessage.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TextBoxRegMailMessage.Location = new System.Drawing.Point(62, 74);
            this.TextBoxRegMailMessage.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.TextBoxRegMailMessage.Multiline = true;
            this.TextBoxRegMailMessage.Name = "TextBoxRegMailMessage";
            this.TextBoxRegMailMessage.ReadOnly = true;
            this.TableLayoutPanelRegMail.SetRowSpan(this.TextBoxRegMailMessage, 2);
            this.TextBoxRegMailMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.TextBoxRegMailMessage.Size = new System.Drawing.Size(415, 104);
            this.TextBoxRegMailMessage.TabIndex = 8;
            //
            //LabelRegMailMessage
            //
            this.LabelRegMailMessage.AutoSize = true;
            this.LabelRegMailMessage.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelRegMailMessage.Location = new System.Drawing.Point(3, 79);
            this.LabelRegMailMessage.Margin = new System.Windows.Forms.Padding(3, 7, 3, 3);
            this.LabelRegMailMessage.Name = "LabelRegMailMessage";
            this.LabelRegMailMessage.Size = new System.Drawing.Size(53, 13);
            this.LabelRegMailMessage.TabIndex = 7;
            this.LabelRegMailMessage.Text = "Message:";
            this.LabelRegMailMessage.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            //
            //PanelPage2Top
            //
            this.PanelPage2Top.Controls.Add(this.LabelPage2Icon);
            this.PanelPage2Top.Controls.Add(this.LabelPage2Important);
            this.PanelPage2Top.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelPage2Top.Location = new System.Drawing.Point(3, 3);
            this.PanelPage2Top.Name = "PanelPage2Top";
            this.PanelPage2Top.Size = new System.Drawing.Size(480, 90);
            this.PanelPage2Top.TabIndex = 1;
            //
            //LabelPage2Icon
            //
            this.LabelPage2Icon.Image = ((System.Drawing.Image)(resources.GetObject("LabelPage2Icon.Image")));
            this.LabelPage2Icon.Location = new System.Drawing.Point(3, -3);
            this.LabelPage2Icon.Name = "LabelPage2Icon";
            this.LabelPage2Icon.Size = new System.Drawing.Size(28, 27);
            this.LabelPage2Icon.TabIndex = 2;
            //
            //LabelPage2Important
            //
            this.LabelPage2Important.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.LabelPage2Important.Location = new System.Drawing.Point(30, 3);
            this.LabelPage2Important.Name = "LabelPage2Important";
            this.LabelPage2Important.Size = new System.Drawing.Size(445, 82);
            this.LabelPage2Important.TabIndex = 1;
            this.LabelPage2Important.Text = resources.GetString("LabelPage2Important.Text");
            //
            //TabPageActivationCode
            //
            this.TabPageActivationCode.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.TabPageActivationCode.Controls.Add(this.TableLayoutPanel2);
            this.TabPageActivationCode.Controls.Add(this.PanelPage3Top);
            this.TabPageActivationCode.Location = new System.Drawing.Point(4, 14);
            this.TabPageActivationCode.Name = "TabPageActivationCode";
            this.TabPageActivationCode.Padding = new System.Windows.Forms.Padding(3);
            this.TabPageActivationCode.Size = new System.Drawing.Size(486, 276);
            this.TabPageActivationCode.TabIndex = 2;
            this.TabPageActivationCode.Text = "Activation Code";
            //
            //TableLayoutPanel2
            //
            this.TableLayoutPanel2.ColumnCount = 1;
            this.TableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            this.TableLayoutPanel2.Controls.Add(this.LabelRegistrationCode, 0, 0);
            this.TableLayoutPanel2.Controls.Add(this.TextBoxActivationCode, 0, 3);
            this.TableLayoutPanel2.Controls.Add(this.TextBoxRegistrationCode, 0, 1);
            this.TableLayoutPanel2.Controls.Add(this.LabelActivationCode, 0, 2);
            this.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TableLayoutPanel2.Location = new System.Drawing.Point(3, 60);
            this.TableLayoutPanel2.Name = "TableLayoutPanel2";
            this.TableLayoutPanel2.RowCount = 4;
            this.TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0f));
            this.TableLayoutPanel2.Size = new System.Drawing.Size(480, 213);
            this.TableLayoutPanel2.TabIndex = 7;
            //
            //LabelRegistrationCode
            //
            this.LabelRegistrationCode.AutoSize = true;
            this.LabelRegistrationCode.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelRegistrationCode.Location = new System.Drawing.Point(6, 12);
            this.LabelRegistrationCode.Margin = new System.Windows.Forms.Padding(6, 12, 6, 3);
            this.LabelRegistrationCode.Name = "LabelRegistrationCode";
            this.LabelRegistrationCode.Size = new System.Drawing.Size(93, 13);
            this.LabelRegistrationCode.TabIndex = 4;
            this.LabelRegistrationCode.Text = "Registration code:";
            this.LabelRegistrationCode.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            //
            //TextBoxActivationCode
            //
            this.TextBoxActivationCode.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TextBoxActivationCode.Location = new System.Drawing.Point(3, 85);
            this.TextBoxActivationCode.Multiline = true;
            this.TextBoxActivationCode.Name = "TextBoxActivationCode";
            this.TextBoxActivationCode.Size = new System.Drawing.Size(474, 125);
            this.TextBoxActivationCode.TabIndex = 6;
            //
            //TextBoxRegistrationCode
            //
            this.TextBoxRegistrationCode.Dock = System.Windows.Forms.DockStyle.Top;
            this.TextBoxRegistrationCode.Location = new System.Drawing.Point(3, 31);
            this.TextBoxRegistrationCode.Name = "TextBoxRegistrationCode";
            this.TextBoxRegistrationCode.ReadOnly = true;
            this.TextBoxRegistrationCode.Size = new System.Drawing.Size(474, 20);
            this.TextBoxRegistrationCode.TabIndex = 3;
            //
            //LabelActivationCode
            //
            this.LabelActivationCode.AutoSize = true;
            this.LabelActivationCode.Dock = System.Windows.Forms.DockStyle.Left;
            this.LabelActivationCode.Location = new System.Drawing.Point(6, 66);
            this.LabelActivationCode.Margin = new System.Windows.Forms.Padding(6, 12, 6, 3);
            this.LabelActivationCode.Name = "LabelActivationCode";
            this.LabelActivationCode.Size = new System.Drawing.Size(84, 13);
            this.LabelActivationCode.TabIndex = 5;
            this.LabelActivationCode.Text = "Activation code:";
            this.LabelActivationCode.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            //
            //PanelPage3Top
            //
            this.PanelPage3Top.Controls.Add(this.LabelPage3Icon);
            this.PanelPage3Top.Controls.Add(this.LabelPage3Important);
            this.PanelPage3Top.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelPage3Top.Location = new System.Drawing.Point(3, 3);
            this.PanelPage3Top.Name = "PanelPage3Top";
            this.PanelPage3Top.Size = new System.Drawing.Size(480, 57);
            this.PanelPage3Top.TabIndex = 2;
            //
            //LabelPage3Icon
            //
            this.LabelPage3Icon.Image = ((System.Drawing.Image)(resources.GetObject("LabelPage3Icon.Image")));
            this.LabelPage3Icon.Location = new System.Drawing.Point(3, -3);
            this.LabelPage3Icon.Name = "LabelPage3Icon";
            this.LabelPage3Icon.Size = new System.Drawing.Size(28, 27);
            this.LabelPage3Icon.TabIndex = 2;
            //
            //LabelPage3Important
            //
            this.LabelPage3Important.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.LabelPage3Important.Location = new System.Drawing.Point(30, 3);
            this.LabelPage3Important.Name = "LabelPage3Important";
            this.LabelPage3Important.Size = new System.Drawing.Size(447, 44);
            this.LabelPage3Important.TabIndex = 1;
            this.LabelPage3Important.Text = "Please check the registration code and then paste the pair activation code from t" + "he activation email.";
            //
            //TabPageFinish
            //
            this.TabPageFinish.Controls.Add(this.ButtonSetRegistrationForAllUsers);
            this.TabPageFinish.Controls.Add(this.LabelSuccessfulRegistration);
            this.TabPageFinish.Controls.Add(this.LabelCopyrightAbout);
            this.TabPageFinish.Controls.Add(this.LabelCopyrightExpire);
            this.TabPageFinish.Location = new System.Drawing.Point(4, 14);
            this.TabPageFinish.Name = "TabPageFinish";
            this.TabPageFinish.Padding = new System.Windows.Forms.Padding(3);
            this.TabPageFinish.Size = new System.Drawing.Size(486, 276);
            this.TabPageFinish.TabIndex = 4;
            this.TabPageFinish.Text = "Finish";
            this.TabPageFinish.UseVisualStyleBackColor = true;
            //
            //ButtonSetRegistrationForAllUsers
            //
            this.ButtonSetRegistrationForAllUsers.Location = new System.Drawing.Point(80, 221);
            this.ButtonSetRegistrationForAllUsers.Name = "ButtonSetRegistrationForAllUsers";
            this.ButtonSetRegistrationForAllUsers.Size = new System.Drawing.Size(311, 23);
            this.ButtonSetRegistrationForAllUsers.TabIndex = 21;
            this.ButtonSetRegistrationForAllUsers.Text = " Set the registration for all users";
            this.ButtonSetRegistrationForAllUsers.UseVisualStyleBackColor = true;
            //
            //LabelSuccessfulRegistration
            //
            this.LabelSuccessfulRegistration.AutoSize = true;
            this.LabelSuccessfulRegistration.Location = new System.Drawing.Point(77, 34);
            this.LabelSuccessfulRegistration.Name = "LabelSuccessfulRegistration";
            this.LabelSuccessfulRegistration.Size = new System.Drawing.Size(244, 13);
            this.LabelSuccessfulRegistration.TabIndex = 20;
            this.LabelSuccessfulRegistration.Text = "Thank you! The product is successfully registered.";
            //
            //LabelCopyrightAbout
            //
            this.LabelCopyrightAbout.AutoSize = true;
            this.LabelCopyrightAbout.Location = new System.Drawing.Point(77, 81);
            this.LabelCopyrightAbout.Name = "LabelCopyrightAbout";
            this.LabelCopyrightAbout.Size = new System.Drawing.Size(100, 13);
            this.LabelCopyrightAbout.TabIndex = 19;
            this.LabelCopyrightAbout.Text = "SaveToDB X.X.X.X";
            //
            //LabelCopyrightExpire
            //
            this.LabelCopyrightExpire.Location = new System.Drawing.Point(77, 122);
            this.LabelCopyrightExpire.Name = "LabelCopyrightExpire";
            this.LabelCopyrightExpire.Size = new System.Drawing.Size(294, 73);
            this.LabelCopyrightExpire.TabIndex = 18;
            this.LabelCopyrightExpire.Text = "This product is licensed to:";
            this.AutoScaleMode = AutoScaleMode.Inherit;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(494, 332);
            this.Controls.Add(this.TabControl1);
            this.Controls.Add(this.PanelBottom);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.HelpButton = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormRegistration";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Register Product";
            this.PanelBottom.ResumeLayout(false);
            this.TabControl1.ResumeLayout(false);
            this.TabPageProduct.ResumeLayout(false);
            this.FlowLayoutPanel2.ResumeLayout(false);
            this.FlowLayoutPanel2.PerformLayout();
            this.TabPageProductCode.ResumeLayout(false);
            this.TabPageProductCode.PerformLayout();
            this.FlowLayoutPanel1.ResumeLayout(false);
            this.FlowLayoutPanel1.PerformLayout();
            this.TabPageUserData.ResumeLayout(false);
            this.TableLayoutPanelUserData.ResumeLayout(false);
            this.TableLayoutPanelUserData.PerformLayout();
            this.PanelPage1Top.ResumeLayout(false);
            this.TabPageVerifyData.ResumeLayout(false);
            this.TableLayoutPanelRegMail.ResumeLayout(false);
            this.TableLayoutPanelRegMail.PerformLayout();
            this.PanelPage2Top.ResumeLayout(false);
            this.TabPageActivationCode.ResumeLayout(false);
            this.TableLayoutPanel2.ResumeLayout(false);
            this.TableLayoutPanel2.PerformLayout();
            this.PanelPage3Top.ResumeLayout(false);
            this.TabPageFinish.ResumeLayout(false);
            this.TabPageFinish.PerformLayout();
            this.ResumeLayout(false);

        }
         internal System.Windows.Forms.Panel PanelBottom
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _PanelBottom;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _PanelBottom = value;
            }
        }
        private System.Windows.Forms.Panel _PanelBottom;

        internal System.Windows.Forms.Button ButtonCancel
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _ButtonCancel;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = ButtonCancel_Click;
                if (_ButtonCancel != null)
                {
                    _ButtonCancel.Click -= obj;
                }
                _ButtonCancel = value;
                if (_ButtonCancel != null)
                {
                    _ButtonCancel.Click += obj;
                }
            }
        }
        private System.Windows.Forms.Button _ButtonCancel;

        internal System.Windows.Forms.Button ButtonBack
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _ButtonBack;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = ButtonBack_Click;
                if (_ButtonBack != null)
                {
                    _ButtonBack.Click -= obj;
                }
                _ButtonBack = value;
                if (_ButtonBack != null)
                {
                    _ButtonBack.Click += obj;
                }
            }
        }
        private System.Windows.Forms.Button _ButtonBack;

        internal System.Windows.Forms.Button ButtonNext
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _ButtonNext;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = ButtonNext_Click;
                if (_ButtonNext != null)
                {
                    _ButtonNext.Click -= obj;
                }
                _ButtonNext = value;
                if (_ButtonNext != null)
                {
                    _ButtonNext.Click += obj;
                }
            }
        }
        private System.Windows.Forms.Button _ButtonNext;

        internal System.Windows.Forms.Button ButtonFinish
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _ButtonFinish;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = ButtonFinish_Click;
                if (_ButtonFinish != null)
                {
                    _ButtonFinish.Click -= obj;
                }
                _ButtonFinish = value;
                if (_ButtonFinish != null)
                {
                    _ButtonFinish.Click += obj;
                }
            }
        }
        private System.Windows.Forms.Button _ButtonFinish;

        internal System.Windows.Forms.TabControl TabControl1
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TabControl1;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                LayoutEventHandler obj = TabControl1_Layout;
                if (_TabControl1 != null)
                {
                    _TabControl1.Layout -= obj;
                }
                _TabControl1 = value;
                if (_TabControl1 != null)
                {
                    _TabControl1.Layout += obj;
                }
            }
        }
        private System.Windows.Forms.TabControl _TabControl1;

        internal System.Windows.Forms.TabPage TabPageUserData
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TabPageUserData;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TabPageUserData = value;
            }
        }
        private System.Windows.Forms.TabPage _TabPageUserData;

        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanelUserData
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TableLayoutPanelUserData;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TableLayoutPanelUserData = value;
            }
        }
        private System.Windows.Forms.TableLayoutPanel _TableLayoutPanelUserData;

        internal System.Windows.Forms.Label LabelFirstName
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelFirstName;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelFirstName = value;
            }
        }
        private System.Windows.Forms.Label _LabelFirstName;

        internal System.Windows.Forms.TextBox TextBoxFirstName
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TextBoxFirstName;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = TextBoxPage1_TextChanged;
                if (_TextBoxFirstName != null)
                {
                    _TextBoxFirstName.TextChanged -= obj;
                }
                _TextBoxFirstName = value;
                if (_TextBoxFirstName != null)
                {
                    _TextBoxFirstName.TextChanged += obj;
                }
            }
        }
        private System.Windows.Forms.TextBox _TextBoxFirstName;

        internal System.Windows.Forms.TextBox TextBoxLastName
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TextBoxLastName;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = TextBoxPage1_TextChanged;
                if (_TextBoxLastName != null)
                {
                    _TextBoxLastName.TextChanged -= obj;
                }
                _TextBoxLastName = value;
                if (_TextBoxLastName != null)
                {
                    _TextBoxLastName.TextChanged += obj;
                }
            }
        }
        private System.Windows.Forms.TextBox _TextBoxLastName;

        internal System.Windows.Forms.Label LabelLastName
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelLastName;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelLastName = value;
            }
        }
        private System.Windows.Forms.Label _LabelLastName;

        internal System.Windows.Forms.Label LabelEmail
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelEmail;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelEmail = value;
            }
        }
        private System.Windows.Forms.Label _LabelEmail;

        internal System.Windows.Forms.Label LabelCompany
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelCompany;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelCompany = value;
            }
        }
        private System.Windows.Forms.Label _LabelCompany;

        internal System.Windows.Forms.Label LabelRole
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelRole;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelRole = value;
            }
        }
        private System.Windows.Forms.Label _LabelRole;

        internal System.Windows.Forms.TextBox TextBoxEmail
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TextBoxEmail;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                CancelEventHandler obj = TextBoxEmail_Validating;
                if (_TextBoxEmail != null)
                {
                    _TextBoxEmail.Validating -= obj;
                }
                _TextBoxEmail = value;
                if (_TextBoxEmail != null)
                {
                    _TextBoxEmail.Validating += obj;
                }
            }
        }
        private System.Windows.Forms.TextBox _TextBoxEmail;

        internal System.Windows.Forms.ListBox ListBoxRole
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _ListBoxRole;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _ListBoxRole = value;
            }
        }
        private System.Windows.Forms.ListBox _ListBoxRole;

        internal System.Windows.Forms.Panel PanelPage1Top
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _PanelPage1Top;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _PanelPage1Top = value;
            }
        }
        private System.Windows.Forms.Panel _PanelPage1Top;

        internal System.Windows.Forms.TabPage TabPageVerifyData
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TabPageVerifyData;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TabPageVerifyData = value;
            }
        }
        private System.Windows.Forms.TabPage _TabPageVerifyData;

        internal System.Windows.Forms.Label LabelState
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelState;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelState = value;
            }
        }
        private System.Windows.Forms.Label _LabelState;

        internal System.Windows.Forms.Label LabelCountry
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelCountry;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelCountry = value;
            }
        }
        private System.Windows.Forms.Label _LabelCountry;

        internal System.Windows.Forms.TextBox TextBoxState
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TextBoxState;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TextBoxState = value;
            }
        }
        private System.Windows.Forms.TextBox _TextBoxState;

        internal System.Windows.Forms.TextBox TextBoxCountry
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TextBoxCountry;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = TextBoxPage1_TextChanged;
                if (_TextBoxCountry != null)
                {
                    _TextBoxCountry.TextChanged -= obj;
                }
                _TextBoxCountry = value;
                if (_TextBoxCountry != null)
                {
                    _TextBoxCountry.TextChanged += obj;
                }
            }
        }
        private System.Windows.Forms.TextBox _TextBoxCountry;

        internal System.Windows.Forms.Label LabelPage1Icon
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelPage1Icon;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelPage1Icon = value;
            }
        }
        private System.Windows.Forms.Label _LabelPage1Icon;

        internal System.Windows.Forms.Label LabelPage1Important
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelPage1Important;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelPage1Important = value;
            }
        }
        private System.Windows.Forms.Label _LabelPage1Important;

        internal System.Windows.Forms.Label LabelCopyrightFirstNameSign
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelCopyrightFirstNameSign;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelCopyrightFirstNameSign = value;
            }
        }
        private System.Windows.Forms.Label _LabelCopyrightFirstNameSign;

        internal System.Windows.Forms.Label LabelCopyrightLastNameSign
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelCopyrightLastNameSign;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelCopyrightLastNameSign = value;
            }
        }
        private System.Windows.Forms.Label _LabelCopyrightLastNameSign;

        internal System.Windows.Forms.Label LabelCopyrightEmalSign
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelCopyrightEmalSign;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelCopyrightEmalSign = value;
            }
        }
        private System.Windows.Forms.Label _LabelCopyrightEmalSign;

        internal System.Windows.Forms.Label LabelCopyrightCompanySign
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelCopyrightCompanySign;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelCopyrightCompanySign = value;
            }
        }
        private System.Windows.Forms.Label _LabelCopyrightCompanySign;

        internal System.Windows.Forms.Label LabelCopyrightCountrySign
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelCopyrightCountrySign;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelCopyrightCountrySign = value;
            }
        }
        private System.Windows.Forms.Label _LabelCopyrightCountrySign;

        internal System.Windows.Forms.Panel PanelPage2Top
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _PanelPage2Top;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _PanelPage2Top = value;
            }
        }
        private System.Windows.Forms.Panel _PanelPage2Top;

        internal System.Windows.Forms.Label LabelPage2Icon
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelPage2Icon;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelPage2Icon = value;
            }
        }
        private System.Windows.Forms.Label _LabelPage2Icon;

        internal System.Windows.Forms.Label LabelPage2Important
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelPage2Important;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelPage2Important = value;
            }
        }
        private System.Windows.Forms.Label _LabelPage2Important;

        internal System.Windows.Forms.LinkLabel LinkLabelPrivacy
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LinkLabelPrivacy;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                LinkLabelLinkClickedEventHandler obj = LinkLabelPrivacy_LinkClicked;
                if (_LinkLabelPrivacy != null)
                {
                    _LinkLabelPrivacy.LinkClicked -= obj;
                }
                _LinkLabelPrivacy = value;
                if (_LinkLabelPrivacy != null)
                {
                    _LinkLabelPrivacy.LinkClicked += obj;
                }
            }
        }
        private System.Windows.Forms.LinkLabel _LinkLabelPrivacy;

        internal System.Windows.Forms.TabPage TabPageActivationCode
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TabPageActivationCode;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TabPageActivationCode = value;
            }
        }
        private System.Windows.Forms.TabPage _TabPageActivationCode;

        internal System.Windows.Forms.Panel PanelPage3Top
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _PanelPage3Top;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _PanelPage3Top = value;
            }
        }
        private System.Windows.Forms.Panel _PanelPage3Top;

        internal System.Windows.Forms.Label LabelPage3Icon
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelPage3Icon;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelPage3Icon = value;
            }
        }
        private System.Windows.Forms.Label _LabelPage3Icon;

        internal System.Windows.Forms.Label LabelPage3Important
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelPage3Important;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelPage3Important = value;
            }
        }
        private System.Windows.Forms.Label _LabelPage3Important;

        internal System.Windows.Forms.TextBox TextBoxActivationCode
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TextBoxActivationCode;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = TextBoxActivationCode_TextChanged;
                if (_TextBoxActivationCode != null)
                {
                    _TextBoxActivationCode.TextChanged -= obj;
                }
                _TextBoxActivationCode = value;
                if (_TextBoxActivationCode != null)
                {
                    _TextBoxActivationCode.TextChanged += obj;
                }
            }
        }
        private System.Windows.Forms.TextBox _TextBoxActivationCode;

        internal System.Windows.Forms.Label LabelActivationCode
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelActivationCode;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelActivationCode = value;
            }
        }
        private System.Windows.Forms.Label _LabelActivationCode;

        internal System.Windows.Forms.Label LabelRegistrationCode
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelRegistrationCode;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelRegistrationCode = value;
            }
        }
        private System.Windows.Forms.Label _LabelRegistrationCode;

        internal System.Windows.Forms.TextBox TextBoxRegistrationCode
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TextBoxRegistrationCode;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TextBoxRegistrationCode = value;
            }
        }
        private System.Windows.Forms.TextBox _TextBoxRegistrationCode;

        internal System.Windows.Forms.CheckBox CheckBoxAgreement
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _CheckBoxAgreement;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = CheckBoxAgreement_CheckedChanged;
                if (_CheckBoxAgreement != null)
                {
                    _CheckBoxAgreement.CheckedChanged -= obj;
                }
                _CheckBoxAgreement = value;
                if (_CheckBoxAgreement != null)
                {
                    _CheckBoxAgreement.CheckedChanged += obj;
                }
            }
        }
        private System.Windows.Forms.CheckBox _CheckBoxAgreement;

        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel2
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TableLayoutPanel2;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TableLayoutPanel2 = value;
            }
        }
        private System.Windows.Forms.TableLayoutPanel _TableLayoutPanel2;

        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanelRegMail
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TableLayoutPanelRegMail;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TableLayoutPanelRegMail = value;
            }
        }
        private System.Windows.Forms.TableLayoutPanel _TableLayoutPanelRegMail;

        internal System.Windows.Forms.TextBox TextBoxRegMailSubject
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TextBoxRegMailSubject;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TextBoxRegMailSubject = value;
            }
        }
        private System.Windows.Forms.TextBox _TextBoxRegMailSubject;

        internal System.Windows.Forms.Label LabelRegMailSubject
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelRegMailSubject;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelRegMailSubject = value;
            }
        }
        private System.Windows.Forms.Label _LabelRegMailSubject;

        internal System.Windows.Forms.Label LabelRegMailFrom
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelRegMailFrom;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelRegMailFrom = value;
            }
        }
        private System.Windows.Forms.Label _LabelRegMailFrom;

        internal System.Windows.Forms.TextBox TextBoxRegMailFrom
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TextBoxRegMailFrom;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TextBoxRegMailFrom = value;
            }
        }
        private System.Windows.Forms.TextBox _TextBoxRegMailFrom;

        internal System.Windows.Forms.TextBox TextBoxRegMailTo
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TextBoxRegMailTo;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TextBoxRegMailTo = value;
            }
        }
        private System.Windows.Forms.TextBox _TextBoxRegMailTo;

        internal System.Windows.Forms.Label LabelRegMailTo
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelRegMailTo;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelRegMailTo = value;
            }
        }
        private System.Windows.Forms.Label _LabelRegMailTo;

        internal System.Windows.Forms.TextBox TextBoxRegMailMessage
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TextBoxRegMailMessage;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TextBoxRegMailMessage = value;
            }
        }
        private System.Windows.Forms.TextBox _TextBoxRegMailMessage;

        internal System.Windows.Forms.Label LabelRegMailMessage
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelRegMailMessage;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelRegMailMessage = value;
            }
        }
        private System.Windows.Forms.Label _LabelRegMailMessage;

        internal System.Windows.Forms.TabPage TabPageProductCode
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TabPageProductCode;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TabPageProductCode = value;
            }
        }
        private System.Windows.Forms.TabPage _TabPageProductCode;

        internal System.Windows.Forms.MaskedTextBox MaskedTextBoxCode
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _MaskedTextBoxCode;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = MaskedTextBoxCode_TextChanged;
                if (_MaskedTextBoxCode != null)
                {
                    _MaskedTextBoxCode.TextChanged -= obj;
                }
                _MaskedTextBoxCode = value;
                if (_MaskedTextBoxCode != null)
                {
                    _MaskedTextBoxCode.TextChanged += obj;
                }
            }
        }
        private System.Windows.Forms.MaskedTextBox _MaskedTextBoxCode;

        internal System.Windows.Forms.RadioButton RadioButtonExpressEdition
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonExpressEdition;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = RadioButtonExpressEdition_CheckedChanged;
                if (_RadioButtonExpressEdition != null)
                {
                    _RadioButtonExpressEdition.CheckedChanged -= obj;
                }
                _RadioButtonExpressEdition = value;
                if (_RadioButtonExpressEdition != null)
                {
                    _RadioButtonExpressEdition.CheckedChanged += obj;
                }
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonExpressEdition;

        internal System.Windows.Forms.RadioButton RadioButtonCopyrightEE
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonCopyrightEE;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = RadioButtonCopyrightEE_CheckedChanged;
                if (_RadioButtonCopyrightEE != null)
                {
                    _RadioButtonCopyrightEE.CheckedChanged -= obj;
                }
                _RadioButtonCopyrightEE = value;
                if (_RadioButtonCopyrightEE != null)
                {
                    _RadioButtonCopyrightEE.CheckedChanged += obj;
                }
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonCopyrightEE;

        internal System.Windows.Forms.TextBox TextBoxCompany
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TextBoxCompany;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = TextBoxPage1_TextChanged;
                if (_TextBoxCompany != null)
                {
                    _TextBoxCompany.TextChanged -= obj;
                }
                _TextBoxCompany = value;
                if (_TextBoxCompany != null)
                {
                    _TextBoxCompany.TextChanged += obj;
                }
            }
        }
        private System.Windows.Forms.TextBox _TextBoxCompany;

        internal System.Windows.Forms.Label LabelCopyrightCheckProductCode
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelCopyrightCheckProductCode;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelCopyrightCheckProductCode = value;
            }
        }
        private System.Windows.Forms.Label _LabelCopyrightCheckProductCode;

        internal System.Windows.Forms.TabPage TabPageFinish
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TabPageFinish;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TabPageFinish = value;
            }
        }
        private System.Windows.Forms.TabPage _TabPageFinish;

        internal System.Windows.Forms.RadioButton RadioButtonRegisterOnline
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonRegisterOnline;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _RadioButtonRegisterOnline = value;
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonRegisterOnline;

        internal System.Windows.Forms.RadioButton RadioButtonRegisterByEmail
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonRegisterByEmail;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _RadioButtonRegisterByEmail = value;
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonRegisterByEmail;

        internal System.Windows.Forms.Label LabelCopyrightExpire
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelCopyrightExpire;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelCopyrightExpire = value;
            }
        }
        private System.Windows.Forms.Label _LabelCopyrightExpire;

        internal System.Windows.Forms.Label LabelCopyrightAbout
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelCopyrightAbout;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelCopyrightAbout = value;
            }
        }
        private System.Windows.Forms.Label _LabelCopyrightAbout;

        internal System.Windows.Forms.Label LabelSuccessfulRegistration
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LabelSuccessfulRegistration;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _LabelSuccessfulRegistration = value;
            }
        }
        private System.Windows.Forms.Label _LabelSuccessfulRegistration;

        internal System.Windows.Forms.CheckBox CheckBoxSubscribe
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _CheckBoxSubscribe;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _CheckBoxSubscribe = value;
            }
        }
        private System.Windows.Forms.CheckBox _CheckBoxSubscribe;

        internal System.Windows.Forms.Button ButtonSetRegistrationForAllUsers
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _ButtonSetRegistrationForAllUsers;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = ButtonSaveRegistrationForAllUsers_Click;
                if (_ButtonSetRegistrationForAllUsers != null)
                {
                    _ButtonSetRegistrationForAllUsers.Click -= obj;
                }
                _ButtonSetRegistrationForAllUsers = value;
                if (_ButtonSetRegistrationForAllUsers != null)
                {
                    _ButtonSetRegistrationForAllUsers.Click += obj;
                }
            }
        }
        private System.Windows.Forms.Button _ButtonSetRegistrationForAllUsers;

        internal System.Windows.Forms.FlowLayoutPanel FlowLayoutPanel1
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _FlowLayoutPanel1;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _FlowLayoutPanel1 = value;
            }
        }
        private System.Windows.Forms.FlowLayoutPanel _FlowLayoutPanel1;

        internal System.Windows.Forms.RadioButton RadioButtonCopyrightPE
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonCopyrightPE;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = RadioButtonCopyrightEE_CheckedChanged;
                if (_RadioButtonCopyrightPE != null)
                {
                    _RadioButtonCopyrightPE.CheckedChanged -= obj;
                }
                _RadioButtonCopyrightPE = value;
                if (_RadioButtonCopyrightPE != null)
                {
                    _RadioButtonCopyrightPE.CheckedChanged += obj;
                }
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonCopyrightPE;

        internal System.Windows.Forms.RadioButton RadioButtonCopyrightSE
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonCopyrightSE;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = RadioButtonCopyrightEE_CheckedChanged;
                if (_RadioButtonCopyrightSE != null)
                {
                    _RadioButtonCopyrightSE.CheckedChanged -= obj;
                }
                _RadioButtonCopyrightSE = value;
                if (_RadioButtonCopyrightSE != null)
                {
                    _RadioButtonCopyrightSE.CheckedChanged += obj;
                }
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonCopyrightSE;

        internal System.Windows.Forms.TabPage TabPageProduct
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TabPageProduct;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TabPageProduct = value;
            }
        }
        private System.Windows.Forms.TabPage _TabPageProduct;

        internal System.Windows.Forms.FlowLayoutPanel FlowLayoutPanel2
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _FlowLayoutPanel2;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _FlowLayoutPanel2 = value;
            }
        }
        private System.Windows.Forms.FlowLayoutPanel _FlowLayoutPanel2;

        internal System.Windows.Forms.RadioButton RadioButtonCopyrightProductRealTimeToExcel
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonCopyrightProductRealTimeToExcel;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _RadioButtonCopyrightProductRealTimeToExcel = value;
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonCopyrightProductRealTimeToExcel;

        internal System.Windows.Forms.RadioButton RadioButtonCopyrightProductRealTimeToDB
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonCopyrightProductRealTimeToDB;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _RadioButtonCopyrightProductRealTimeToDB = value;
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonCopyrightProductRealTimeToDB;

        internal System.Windows.Forms.RadioButton RadioButtonCopyrightProductSaveToDB
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonCopyrightProductSaveToDB;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _RadioButtonCopyrightProductSaveToDB = value;
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonCopyrightProductSaveToDB;

        internal System.Windows.Forms.Button ButtonHelp
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _ButtonHelp;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = ButtonHelp_Click;
                if (_ButtonHelp != null)
                {
                    _ButtonHelp.Click -= obj;
                }
                _ButtonHelp = value;
                if (_ButtonHelp != null)
                {
                    _ButtonHelp.Click += obj;
                }
            }
        }
        private System.Windows.Forms.Button _ButtonHelp;

        internal System.Windows.Forms.LinkLabel LinkLabelCompareEditions
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LinkLabelCompareEditions;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                LinkLabelLinkClickedEventHandler obj = LinkCompareEditions_LinkClicked;
                if (_LinkLabelCompareEditions != null)
                {
                    _LinkLabelCompareEditions.LinkClicked -= obj;
                }
                _LinkLabelCompareEditions = value;
                if (_LinkLabelCompareEditions != null)
                {
                    _LinkLabelCompareEditions.LinkClicked += obj;
                }
            }
        }
        private System.Windows.Forms.LinkLabel _LinkLabelCompareEditions;

        internal System.Windows.Forms.LinkLabel LinkLabelPurchase
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _LinkLabelPurchase;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                LinkLabelLinkClickedEventHandler obj = LinkPurchase_LinkClicked;
                if (_LinkLabelPurchase != null)
                {
                    _LinkLabelPurchase.LinkClicked -= obj;
                }
                _LinkLabelPurchase = value;
                if (_LinkLabelPurchase != null)
                {
                    _LinkLabelPurchase.LinkClicked += obj;
                }
            }
        }
        private System.Windows.Forms.LinkLabel _LinkLabelPurchase;

        internal System.Windows.Forms.RadioButton RadioButtonCopyrightProductGsqlcmd
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonCopyrightProductGsqlcmd;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _RadioButtonCopyrightProductGsqlcmd = value;
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonCopyrightProductGsqlcmd;

        internal System.Windows.Forms.RadioButton RadioButtonCopyrightProductGwebcmd
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonCopyrightProductGwebcmd;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _RadioButtonCopyrightProductGwebcmd = value;
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonCopyrightProductGwebcmd;

        internal System.Windows.Forms.ComboBox ComboBoxLanguage
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _ComboBoxLanguage;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler obj = ComboBoxLanguage_SelectedIndexChanged;
                if (_ComboBoxLanguage != null)
                {
                    _ComboBoxLanguage.SelectedIndexChanged -= obj;
                }
                _ComboBoxLanguage = value;
                if (_ComboBoxLanguage != null)
                {
                    _ComboBoxLanguage.SelectedIndexChanged += obj;
                }
            }
        }
        private System.Windows.Forms.ComboBox _ComboBoxLanguage;

        internal System.Windows.Forms.RadioButton RadioButtonCopyrightProductODataDB
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonCopyrightProductODataDB;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _RadioButtonCopyrightProductODataDB = value;
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonCopyrightProductODataDB;

        internal System.Windows.Forms.RadioButton RadioButtonCopyrightProductMarketDataDownloader
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _RadioButtonCopyrightProductMarketDataDownloader;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _RadioButtonCopyrightProductMarketDataDownloader = value;
            }
        }
        private System.Windows.Forms.RadioButton _RadioButtonCopyrightProductMarketDataDownloader;

        private void TabControl1_Layout(object sender, LayoutEventArgs e)
        {
            if (TabControl1.SelectedTab != null)
            {
                TabControl1.Region = new System.Drawing.Region(new RectangleF(TabControl1.SelectedTab.Left, TabControl1.SelectedTab.Top, TabControl1.SelectedTab.Width, TabControl1.SelectedTab.Height));
            }
        }

        internal ProductFamily Mode { get; set; }

        internal string ProductFamilyName { get; set; }

        internal string ProductFamilyVersion { get; set; }

        private bool IsSetForAllUsers { get; set; }

        private string SourcePage2ImportantText;

        private static string KeyName = @"HKEY_CURRENT_USER\Software\Galtario\RegisterProduct\6.0";

        private static string _DisplayLanguage;

        public FormRegistration()
            :base()
        {
            Load += Form_Load;
            Shown += FormRegistration_Shown;
            HelpButtonClicked += Form_HelpButtonClicked;
            HelpRequested += Form_HelpRequested;

            this.IsProductCodeOK = false;
            this.IsActivationCodeOK = false;
            this.IsExpressEnabled = false;
            this.Mode = ProductFamily.NotInitialized;
            this.ProductFamilyName = "SaveToDB";
            this.ProductFamilyVersion = "";
            InitializeComponent();
        }

        internal static string DisplayLanguage
        {
            get
            {
                if (string.IsNullOrEmpty(_DisplayLanguage))
                {
                    _DisplayLanguage = Conversions.ToString(Microsoft.Win32.Registry.GetValue(KeyName, "DisplayLanguage", null));
                }
                return _DisplayLanguage;
            }

            set
            {
                _DisplayLanguage = value;
                Microsoft.Win32.Registry.SetValue(KeyName, "DisplayLanguage", value);
            }
        }

        private void ReadCommandLineArgs()
        {
            var parser = new CommandLineParser(Environment.GetCommandLineArgs());

            // Set product family by first parameter
            if (string.IsNullOrEmpty(parser.GetParameter(1)))
            {
                Mode = ProductFamily.NotInitialized;
            }
            else
            {
                var param = parser.GetParameter(1).ToUpperInvariant();
                switch (param)
                {
                    case "SAVETODB":
                        {
                            Mode = ProductFamily.SaveToDB;
                            break;
                        }

                    case "ODATADB":
                        {
                            Mode = ProductFamily.ODataDB;
                            break;
                        }

                    case "REALTIMETODB":
                        {
                            Mode = ProductFamily.RealTimeToDB;
                            break;
                        }

                    case "REALTIMETOEXCEL":
                        {
                            Mode = ProductFamily.RealTimeToExcel;
                            break;
                        }

                    case "GWEBCMD":
                        {
                            Mode = ProductFamily.gwebcmd;
                            break;
                        }

                    case "GSQLCMD":
                        {
                            Mode = ProductFamily.gsqlcmd;
                            break;
                        }

                    case "MARKETDATADOWNLOADER":
                    case "MARKETDATA":
                        {
                            Mode = ProductFamily.MarketDataDownloader;
                            break;
                        }

                    default:
                        {
                            Mode = ProductFamily.NotInitialized;
                            break;
                        }
                }
            }

            // Product family not initialized in command line arguments
            if (Mode == ProductFamily.NotInitialized)
            {
                // Try to detect product family
                var dict = new Dictionary<string, ProductFamily>() { { "savetodb.dll", ProductFamily.SaveToDB }, { "Galtario.ODataDB.dll", ProductFamily.ODataDB }, { "RealTimeToDB.exe", ProductFamily.RealTimeToDB }, { "RealTimeToExcel.dll", ProductFamily.RealTimeToExcel }, { "gsqlcmd.exe", ProductFamily.gsqlcmd }, { "gwebcmd.exe", ProductFamily.gwebcmd }, { "market-data.exe", ProductFamily.MarketDataDownloader } };
                int countFamily = 0;
                foreach (var pair in dict)
                {
                    if (File.Exists(pair.Key))
                    {
                        countFamily = checked(countFamily + 1);
                        if (countFamily > 1)
                        {
                            Mode = ProductFamily.NotInitialized;
                            break;
                        }
                        else
                        {
                            Mode = pair.Value;
                        }
                    }
                }
            }

            ProductFamilyVersion = parser.GetParameter(2);
            IsSetForAllUsers = parser.HasOption("ALLUSERS");
            _DisplayLanguage = parser.GetOption("Language=");
            if (string.IsNullOrEmpty(_DisplayLanguage))
            {
                _DisplayLanguage = ConfigurationHelper.GetAppSettingsString("appCulture", null);
            }
        }

        private void Form_Load(object sender, EventArgs e)
        {
            ReadCommandLineArgs();
            LoadLanguage(false);

            if (!System.Windows.Forms.VisualStyles.VisualStyleInformation.IsEnabledByUser || !System.Windows.Forms.VisualStyles.VisualStyleInformation.IsSupportedByOS)
            {
                // Set BackColor to control without theme
                BackColor = SystemColors.ControlLightLight;

                foreach (TabPage page in TabControl1.TabPages)
                {
                    page.BackColor = SystemColors.ControlLightLight;
                }

                ApplyControl(this);
            }

            if (Environment.OSVersion.Version.Major >= 6)
            {
                // Set the ShieldIcon for button:
                try
                {
                    bool isRunAsAdmin = AdminHelper.IsRunAsAdmin();
                    ButtonSetRegistrationForAllUsers.FlatStyle = FlatStyle.System;
                    NativeMethods.SendMessage(ButtonSetRegistrationForAllUsers.Handle, NativeMethods.BCM_SETSHIELD, IntPtr.Zero, (IntPtr)Interaction.IIf(isRunAsAdmin, IntPtr.Zero, (object)new IntPtr(1)));
                }
                catch (ArgumentException ex)
                {
                    ProjectData.SetProjectError(ex);
                    ArgumentException obex = ex;
                    ProjectData.ClearProjectError();
                }
                catch (System.Security.SecurityException ex)
                {
                    ProjectData.SetProjectError(ex);
                    var obex = ex;
                    ProjectData.ClearProjectError();
                }
                catch (System.ComponentModel.Win32Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    var obex = ex;
                    ProjectData.ClearProjectError();
                }
            }

            SetProduct();
            UpdateButtons();
        }

        private string GetDefaultVersion(string version)
        {
            return string.IsNullOrEmpty(ProductFamilyVersion) ? version : ProductFamilyVersion;
        }

        private void SetProduct()
        {
            switch (Mode)
            {
                case ProductFamily.SaveToDB:
                    {
                        ProductFamilyVersion = DbRegRegistry.GetAssemblyVersion("savetodb.dll", GetDefaultVersion("6.0"));
                        break;
                    }

                case ProductFamily.ODataDB:
                    {
                        ProductFamilyVersion = DbRegRegistry.GetAssemblyVersion("Galtario.DataServices.dll", GetDefaultVersion("1.5"));
                        break;
                    }

                case ProductFamily.RealTimeToDB:
                    {
                        ProductFamilyVersion = DbRegRegistry.GetAssemblyVersion("realtimetodb.exe", GetDefaultVersion("4.0"));
                        break;
                    }

                case ProductFamily.RealTimeToExcel:
                    {
                        ProductFamilyVersion = DbRegRegistry.GetAssemblyVersion("realtimetoexcel.dll", GetDefaultVersion("4.0"));
                        break;
                    }

                case ProductFamily.gwebcmd:
                    {
                        ProductFamilyVersion = DbRegRegistry.GetAssemblyVersion("gwebcmd.exe", GetDefaultVersion("3.0"));
                        break;
                    }

                case ProductFamily.gsqlcmd:
                    {
                        ProductFamilyVersion = DbRegRegistry.GetAssemblyVersion("gsqlcmd.exe", GetDefaultVersion("3.0"));
                        break;
                    }

                case ProductFamily.MarketDataDownloader:
                    {
                        ProductFamilyVersion = DbRegRegistry.GetAssemblyVersion("market-data.exe", GetDefaultVersion("1.0"));
                        break;
                    }

                default:
                    {
                        return;
                    }
            }

            UpdateModeControls();

            // Registry info
            string productCode = DbRegRegistry.ProductCode;
            string registrationCode = DbRegRegistry.RegistrationCode;
            string activationCode = DbRegRegistry.ActivationCode;
            if (!string.IsNullOrEmpty(productCode))
            {
                try
                {
                    var P = new PCode(productCode);
                    if (P.VerifyCode())
                    {
                        switch (P.Product)
                        {
                            case (int)ProductEditionCode.SaveToDB_Enterprise:
                            case (int)ProductEditionCode.RealTimeToDB_Enterprise:
                            case (int)ProductEditionCode.RealTimeToExcel_Enterprise:
                            case (int)ProductEditionCode.gwebcmd_Enterprise:
                            case (int)ProductEditionCode.ODataDB_Unlimited:
                            case (int)ProductEditionCode.MarketDataDownloader_Enterprise:
                                {
                                    MaskedTextBoxCode.Text = productCode;
                                    RadioButtonCopyrightEE.Checked = true;
                                    break;
                                }

                            case (int)ProductEditionCode.RealTimeToDB_Standard:
                            case (int)ProductEditionCode.RealTimeToExcel_Standard:
                            case (int)ProductEditionCode.ODataDB_Enterprise_200:
                                {
                                    MaskedTextBoxCode.Text = productCode;
                                    RadioButtonCopyrightSE.Checked = true;
                                    break;
                                }

                            case (int)ProductEditionCode.SaveToDB_Personal:
                            case (int)ProductEditionCode.RealTimeToDB_Personal:
                            case (int)ProductEditionCode.RealTimeToExcel_Personal:
                            case (int)ProductEditionCode.gsqlcmd_Personal:
                            case (int)ProductEditionCode.gwebcmd_Personal:
                            case (int)ProductEditionCode.ODataDB_Enterprise_20:
                            case (int)ProductEditionCode.MarketDataDownloader_Personal:
                                {
                                    MaskedTextBoxCode.Text = productCode;
                                    RadioButtonCopyrightPE.Checked = true;
                                    break;
                                }
                        }
                    }
                }
                catch (ArgumentException ex)
                {
                    ProjectData.SetProjectError(ex);
                    ArgumentException arg = ex;
                    ProjectData.ClearProjectError();
                }
            }

            CheckProductCode();
            TextBoxFirstName.Text = DbRegRegistry.FirstName;
            TextBoxLastName.Text = DbRegRegistry.LastName;
            TextBoxCompany.Text = DbRegRegistry.Company;
            TextBoxEmail.Text = DbRegRegistry.email;
            TextBoxCountry.Text = DbRegRegistry.Country;
            TextBoxState.Text = DbRegRegistry.State;
            CheckBoxSubscribe.Checked = DbRegRegistry.Subscribe != 0;
            foreach (TextBox textBox in new TextBox[] { TextBoxFirstName, TextBoxLastName, TextBoxCompany, TextBoxEmail, TextBoxCountry })
            {
                ChangeCheckMark(textBox);
            }

            ListBoxRole.SelectedIndex = GetRoleIndex(DbRegRegistry.Role);
            if (!string.IsNullOrEmpty(registrationCode))
            {
                CheckBoxAgreement.Checked = true;
            }

            LabelPage2Important.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, LabelPage2Important.Text, TextBoxEmail.Text);
            TextBoxRegMailFrom.Text = TextBoxEmail.Text;
            TextBoxRegMailMessage.Text = GetMailBody();
            if (registrationCode == GetRegistrationCode())
            {
                TextBoxRegistrationCode.Text = registrationCode;
                TextBoxActivationCode.Text = activationCode;
            }

            CheckActivationCode();
            if (!IsActivationCodeOK)
            {
                TextBoxActivationCode.Text = null;
            }

            ShowFinishInfo();
            if (TabControl1.SelectedTab.Name == TabPageProduct.Name)
            {
                TabControl1.SelectedTab = TabPageProductCode;
            }
            else if (IsActivationCodeOK)
            {
                TabControl1.SelectedTab = TabPageFinish;
            }
            else if (!string.IsNullOrEmpty(registrationCode))
            {
                TabControl1.SelectedTab = TabPageActivationCode;
                TextBoxActivationCode.Select();
            }
            else
            {
                TabControl1.SelectedTab = TabPageProductCode;
                RadioButtonExpressEdition.Select();
            }
            string appLocation = Assembly.GetExecutingAssembly().Location;
            string appDir = Path.GetDirectoryName(appLocation);
            var appCulture = GetAppCulture(DisplayLanguage);
            var helpName = appLocation;
            switch (Mode)
            {
                case ProductFamily.SaveToDB:
                    {
                        helpName = "SaveToDB";
                        break;
                    }

                case ProductFamily.ODataDB:
                    {

                        helpName = "ODataDB";
                        break;
                    }

                case ProductFamily.RealTimeToDB:
                    {
                        helpName = "RealTimeToDB";
                        break;
                    }

                case ProductFamily.RealTimeToExcel:
                    {
                        helpName = "RealTimeToExcel";
                        break;
                    }

                case ProductFamily.gwebcmd:
                    {
                        helpName = "gwebcmd";
                        break;
                    }

                case ProductFamily.gsqlcmd:
                    {
                        helpName = "gsqlcmd";
                        break;
                    }

                case ProductFamily.MarketDataDownloader:
                    {
                        helpName = "market-data";
                        break;
                    }
            }

            AppHelp.Load(appDir, helpName, appCulture);
        }

        private void UpdateModeControls()
        {
            RadioButtonExpressEdition.Checked = true;
            switch (Mode)
            {
                case ProductFamily.SaveToDB:
                    {
                        ProductFamilyName = "SaveToDB";
                        RadioButtonCopyrightPE.Visible = true;
                        RadioButtonCopyrightSE.Visible = false;
                        ExpressCode = "77MBB-G3XMV-KG734-F22";
                        if (string.CompareOrdinal(ProductFamilyVersion, "3.0") < 0)
                        {
                            DbRegRegistry.ProductAndVersion = @"SaveToDB\2.0";
                        }
                        else if (string.CompareOrdinal(ProductFamilyVersion, "5.0") < 0)
                        {
                            DbRegRegistry.ProductAndVersion = @"SaveToDB\3.0";
                            DbRegRegistry.CopyRegInfo(@"SaveToDB\2.0");
                        }
                        else if (string.CompareOrdinal(ProductFamilyVersion, "6.0") < 0)
                        {
                            DbRegRegistry.ProductAndVersion = @"SaveToDB\5.0";
                            DbRegRegistry.CopyRegInfo(@"SaveToDB\3.0");
                            DbRegRegistry.CopyRegInfo(@"SaveToDB\2.0");
                        }
                        else
                        {
                            DbRegRegistry.ProductAndVersion = @"SaveToDB\6.0";
                            DbRegRegistry.CopyRegInfo(@"SaveToDB\5.0");
                            DbRegRegistry.CopyRegInfo(@"SaveToDB\3.0");
                            DbRegRegistry.CopyRegInfo(@"SaveToDB\2.0");
                            RadioButtonCopyrightEE.Checked = true;
                        }

                        IsExpressEnabled = string.CompareOrdinal(ProductFamilyVersion, "6.0") < 0;
                        LabelRole.Visible = true;
                        ListBoxRole.Visible = true;
                        break;
                    }

                case ProductFamily.ODataDB:
                    {
                        ProductFamilyName = "ODataDB";
                        RadioButtonCopyrightPE.Visible = true;
                        RadioButtonCopyrightSE.Visible = true;
                        ExpressCode = "B2W4M-QKPDW-H4D34-K7T";
                        DbRegRegistry.ProductAndVersion = "ODataDB" + @"\1.0";
                        IsExpressEnabled = string.CompareOrdinal(ProductFamilyVersion, "1.5") < 0;
                        RadioButtonCopyrightPE.Checked = true;
                        LabelRole.Visible = false;
                        ListBoxRole.Visible = false;
                        break;
                    }

                case ProductFamily.RealTimeToDB:
                    {
                        ProductFamilyName = "RealTimeToDB";
                        RadioButtonCopyrightPE.Visible = true;
                        RadioButtonCopyrightSE.Visible = true;
                        ExpressCode = "82RVD-6BG4H-W23RP-Y2C";
                        if (string.CompareOrdinal(ProductFamilyVersion, "4.0") < 0)
                        {
                            DbRegRegistry.ProductAndVersion = @"RealTimeToDB\2.0";
                        }
                        else
                        {
                            DbRegRegistry.ProductAndVersion = @"RealTimeToDB\4.0";
                            DbRegRegistry.CopyRegInfo(@"RealTimeToDB\2.0");
                            RadioButtonCopyrightPE.Checked = true;
                        }

                        IsExpressEnabled = string.CompareOrdinal(ProductFamilyVersion, "4.0") < 0;
                        LabelRole.Visible = false;
                        ListBoxRole.Visible = false;
                        break;
                    }

                case ProductFamily.RealTimeToExcel:
                    {
                        ProductFamilyName = "RealTimeToExcel";
                        RadioButtonCopyrightPE.Visible = true;
                        RadioButtonCopyrightSE.Visible = true;
                        ExpressCode = "934K6-9JGTC-VPYCG-D8B";
                        if (string.CompareOrdinal(ProductFamilyVersion, "4.0") < 0)
                        {
                            DbRegRegistry.ProductAndVersion = @"RealTimeToExcel\2.0";
                        }
                        else
                        {
                            DbRegRegistry.ProductAndVersion = @"RealTimeToExcel\4.0";
                            DbRegRegistry.CopyRegInfo(@"RealTimeToExcel\2.0");
                            RadioButtonCopyrightPE.Checked = true;
                        }

                        IsExpressEnabled = string.CompareOrdinal(ProductFamilyVersion, "4.0") < 0;
                        LabelRole.Visible = false;
                        ListBoxRole.Visible = false;
                        break;
                    }

                case ProductFamily.gwebcmd:
                    {
                        ProductFamilyName = "gwebcmd";
                        RadioButtonCopyrightPE.Visible = true;
                        RadioButtonCopyrightSE.Visible = false;
                        ExpressCode = "9GW8C-VKGKB-3XJGX-V7D";
                        if (string.CompareOrdinal(ProductFamilyVersion, "3.0") < 0)
                        {
                            DbRegRegistry.ProductAndVersion = @"gwebcmd\2.0";
                        }
                        else
                        {
                            DbRegRegistry.ProductAndVersion = @"gwebcmd\3.0";
                            DbRegRegistry.CopyRegInfo(@"gwebcmd\2.0");
                            RadioButtonCopyrightEE.Checked = true;
                        }

                        IsExpressEnabled = string.CompareOrdinal(ProductFamilyVersion, "3.0") < 0;
                        LabelRole.Visible = false;
                        ListBoxRole.Visible = false;
                        break;
                    }

                case ProductFamily.gsqlcmd:
                    {
                        ProductFamilyName = "gsqlcmd";
                        RadioButtonCopyrightPE.Visible = true;
                        RadioButtonCopyrightSE.Visible = false;
                        ExpressCode = "9BQQY-KQY2R-X23PQ-67M";
                        if (string.CompareOrdinal(ProductFamilyVersion, "3.0") < 0)
                        {
                            DbRegRegistry.ProductAndVersion = @"gsqlcmd\2.0";
                        }
                        else
                        {
                            DbRegRegistry.ProductAndVersion = @"gsqlcmd\3.0";
                            DbRegRegistry.CopyRegInfo(@"gsqlcmd\2.0");
                            RadioButtonCopyrightEE.Checked = true;
                        }

                        IsExpressEnabled = string.CompareOrdinal(ProductFamilyVersion, "3.0") < 0;
                        LabelRole.Visible = false;
                        ListBoxRole.Visible = false;
                        break;
                    }

                case ProductFamily.MarketDataDownloader:
                    {
                        ProductFamilyName = "Market Data Downloader";
                        RadioButtonCopyrightPE.Visible = true;
                        RadioButtonCopyrightSE.Visible = false;
                        ExpressCode = null;
                        DbRegRegistry.RegCompanyKey = "";
                        DbRegRegistry.ProductAndVersion = @"MarketDataDownloader\1.0";
                        IsExpressEnabled = false;
                        LabelRole.Visible = false;
                        ListBoxRole.Visible = false;
                        break;
                    }
            }

            // Not show Express
            if (!IsExpressEnabled)
            {
                ExpressCode = null;
                RadioButtonExpressEdition.Visible = false;
                if (RadioButtonExpressEdition.Checked)
                {
                    RadioButtonCopyrightPE.Checked = true;
                }
            }

            if (Mode == ProductFamily.ODataDB)
            {
                RadioButtonCopyrightPE.Text = ProductFamilyName + " Enterprise 20 Users";
                RadioButtonCopyrightSE.Text = ProductFamilyName + " Enterprise 200 Users";
                RadioButtonCopyrightEE.Text = ProductFamilyName + " Unlimited";
            }
            else
            {
                RadioButtonCopyrightPE.Text = ProductFamilyName + " Personal";
                RadioButtonCopyrightSE.Text = ProductFamilyName + " Standard";
                RadioButtonCopyrightEE.Text = ProductFamilyName + " Enterprise";
            }

            // Update title
            Text = LocalizationManager.GetString("Register {0}", ProductFamilyName);

            if (LocalizationManager.CultureInfo.TwoLetterISOLanguageName == "en")
            {
                RadioButtonExpressEdition.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, LocalizationManager.GetString("{0} for free"), ProductFamilyName + " Express");
                LinkLabelPurchase.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, LocalizationManager.GetString("Purchase {0}"), ProductFamilyName);
            }
            else
            {
                RadioButtonExpressEdition.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, RadioButtonExpressEdition.Text, ProductFamilyName + " Express");
                LinkLabelPurchase.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, LinkLabelPurchase.Text, ProductFamilyName);
            }

            TextBoxRegMailSubject.Text = ProductFamilyName + " Registration";
            LabelCopyrightAbout.Text = ProductFamilyName + " X.X.X.X";
        }

        private void FormRegistration_Shown(object sender, EventArgs e)
        {
            if (IsSetForAllUsers)
            {
                IsSetForAllUsers = false;
                CopyAllUsers();
            }
        }

        private static int GetRoleIndex(int role)
        {
            switch (role)
            {
                case 0:
                    {
                        return 0;
                    }

                case 1:
                    {
                        return 1;
                    }

                case 2:
                    {
                        return 3;
                    }

                case 3:
                    {
                        return 4;
                    }

                case 4:
                    {
                        return 2;
                    }

                default:
                    {
                        return 0;
                    }
            }
        }

        private static int GetRoleFromIndex(int index)
        {
            switch (index)
            {
                case 0:
                    {
                        return 0;
                    }

                case 1:
                    {
                        return 1;
                    }

                case 2:
                    {
                        return 4;
                    }

                case 3:
                    {
                        return 2;
                    }

                case 4:
                    {
                        return 3;
                    }

                default:
                    {
                        return 0;
                    }
            }
        }

        private void ApplyControl(Control control)
        {
            string typeName = control.GetType().ToString();
            if (typeName == "System.Windows.Forms.Button")
            {
                var button = (Button)control;
                if (button.FlatStyle == FlatStyle.Standard)
                {
                    // Set BackColor for button with Standard style only
                    button.BackColor = SystemColors.Control;
                }
            }

            foreach (Control child in control.Controls)
            {
                ApplyControl(child);
            }
        }

        
        private static int GetLanguageIndex(string name)
        {
            if (string.IsNullOrEmpty(name))
            {
                return 0;
            }
            else
            {
                switch ((name.Length > 2 ? name.Substring(0, 2) : name).ToUpperInvariant())
                {
                    case "FR":
                        {
                            return 1;
                        }

                    case "IT":
                        {
                            return 2;
                        }

                    case "RU":
                        {
                            return 3;
                        }

                    default:
                        {
                            return 0;
                        }
                }

            }
        }

        private static string GetLanguageName(int index)
        {
            switch (index)
            {
                case 1:
                    {
                        return "fr-FR";
                    }

                case 2:
                    {
                        return "it-IT";
                    }

                case 3:
                    {
                        return "ru-RU";
                    }

                default:
                    {
                        return "en-US";
                    }
            }
        }

        internal static System.Globalization.CultureInfo GetAppCulture(string appCultureName)
        {
            if (string.IsNullOrEmpty(appCultureName))
            {
                return System.Globalization.CultureInfo.CurrentCulture;
            }
            else
            {
                try
                {
                    return System.Globalization.CultureInfo.GetCultureInfo(appCultureName);
                }
                catch (System.Globalization.CultureNotFoundException ex)
                {
                    ProjectData.SetProjectError(ex);
                    System.Globalization.CultureNotFoundException obex = ex;
                    ProjectData.ClearProjectError();
                    return System.Globalization.CultureInfo.CurrentCulture;
                }
            }
        }

        private void ComboBoxLanguage_SelectedIndexChanged(object sender, EventArgs e)
        {
            DisplayLanguage = GetLanguageName(ComboBoxLanguage.SelectedIndex);
            LoadLanguage(true);
        }

        private void LoadLanguage(bool reload)
        {
            if (!reload)
            {
                LocalizationManager.AddString("{0} for free", RadioButtonExpressEdition.Text);
                LocalizationManager.AddString("Purchase {0}", LinkLabelPurchase.Text);
                SourcePage2ImportantText = LabelPage2Important.Text;
            }

            string appLocation = Assembly.GetExecutingAssembly().Location;
            string appDir = Path.GetDirectoryName(appLocation);
            var appCulture = GetAppCulture(DisplayLanguage);
            string appName = Path.GetFileNameWithoutExtension(appLocation);

            LocalizationManager.Path = appDir + "\\Languages";
            LocalizationManager.Load(appName + "-", appCulture);
            LocalizationManager.Load(this);

            if (!reload)
            {
                ComboBoxLanguage.SelectedIndex = GetLanguageIndex(appCulture.TwoLetterISOLanguageName);
            }

            if (!string.IsNullOrEmpty(LabelPage2Important.Text))
            {
                SourcePage2ImportantText = LabelPage2Important.Text;
            }

            if (appCulture.TwoLetterISOLanguageName == "en")
            {
                RadioButtonExpressEdition.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, LocalizationManager.GetString("{0} for free"), ProductFamilyName + " Express");
                LinkLabelPurchase.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, LocalizationManager.GetString("Purchase {0}"), ProductFamilyName);
            }
            else
            {
                RadioButtonExpressEdition.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, RadioButtonExpressEdition.Text, ProductFamilyName + " Express");
                LinkLabelPurchase.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, LinkLabelPurchase.Text, ProductFamilyName);
            }

            if (Mode == ProductFamily.NotInitialized)
            {
                Text = LocalizationManager.GetString("Register Product");
            }
            else
            {
                Text = LocalizationManager.GetString("Register {0}", ProductFamilyName);
            }

            ListBoxRole.Items.Clear();
            ListBoxRole.Items.Add(LocalizationManager.GetString("IT Manager"));
            ListBoxRole.Items.Add(LocalizationManager.GetString("Database Developer"));
            ListBoxRole.Items.Add(LocalizationManager.GetString("Excel Developer"));
            ListBoxRole.Items.Add(LocalizationManager.GetString("Excel User"));
            ListBoxRole.Items.Add(LocalizationManager.GetString("Other"));
        }

        private void SaveLanguage()
        {
            LocalizationManager.Save(this);
            LocalizationManager.Save();
        }

        private void SaveRegData(bool isFinish)
        {
            if (isFinish || string.IsNullOrEmpty(DbRegRegistry.ActivationCode))
            {
                DbRegRegistry.ProductCode = GetProductCode();
                DbRegRegistry.FirstName = Strings.Trim(TextBoxFirstName.Text);
                DbRegRegistry.LastName = Strings.Trim(TextBoxLastName.Text);
                DbRegRegistry.email = Strings.Trim(TextBoxEmail.Text);
                DbRegRegistry.Company = Strings.Trim(TextBoxCompany.Text);
                DbRegRegistry.Country = Strings.Trim(TextBoxCountry.Text);
                DbRegRegistry.State = Strings.Trim(TextBoxState.Text);
                DbRegRegistry.Role = GetRoleFromIndex(ListBoxRole.SelectedIndex);
                DbRegRegistry.Subscribe = CheckBoxSubscribe.Checked ? 1 : 0;
                if (IsActivationCodeOK)
                {
                    DbRegRegistry.RegistrationCode = GetRegistrationCode();
                    DbRegRegistry.ActivationCode = Strings.Trim(TextBoxActivationCode.Text);
                }
                else if (IsProductCodeOK && RadioButtonRegisterByEmail.Checked && FieldsFilled())
                {
                    DbRegRegistry.RegistrationCode = GetRegistrationCode();
                    DbRegRegistry.ActivationCode = null;
                }
                else
                {
                    DbRegRegistry.RegistrationCode = null;
                    DbRegRegistry.ActivationCode = null;
                }
            }
        }

        private void UpdateButtons()
        {
            string name = TabControl1.SelectedTab.Name;
            if (name == TabPageProduct.Name)
            {
                ButtonFinish.Enabled = false;
                ButtonNext.Enabled = true;
                ButtonBack.Enabled = false;
            }
            else if (name == TabPageProductCode.Name)
            {
                ButtonFinish.Enabled = false;
                ButtonNext.Enabled = IsProductCodeOK;
                ButtonBack.Enabled = false;
            }
            else if (name == TabPageUserData.Name)
            {
                ButtonFinish.Enabled = false;
                ButtonNext.Enabled = FieldsFilled();
                ButtonBack.Enabled = true;
            }
            else if (name == TabPageVerifyData.Name)
            {
                ButtonFinish.Enabled = false;
                ButtonNext.Enabled = true;
                ButtonBack.Enabled = true;
            }
            else if (name == TabPageActivationCode.Name)
            {
                ButtonFinish.Enabled = false;
                ButtonNext.Enabled = IsActivationCodeOK;
                ButtonBack.Enabled = true;
            }
            else if (name == TabPageFinish.Name)
            {
                ButtonFinish.Enabled = true;
                ButtonNext.Enabled = false;
                ButtonBack.Enabled = true;
            }
        }

        private void ButtonCancel_Click(object sender, EventArgs e)
        {
            SaveRegData(false);
            Close();
        }

        private void ButtonFinish_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void ButtonBack_Click(object sender, EventArgs e)
        {
            string name = TabControl1.SelectedTab.Name;
            if (name == TabPageProductCode.Name)
            {
                // do nothing
            }
            else if (name == TabPageUserData.Name)
            {
                TabControl1.SelectedIndex = checked(TabControl1.SelectedIndex - 1);
            }
            else if (name == TabPageVerifyData.Name)
            {
                TabControl1.SelectedIndex = checked(TabControl1.SelectedIndex - 1);
            }
            else if (name == TabPageActivationCode.Name)
            {
                TabControl1.SelectedIndex = checked(TabControl1.SelectedIndex - 1);
            }
            else if (name == TabPageFinish.Name)
            {
                TabControl1.SelectedTab = TabPageUserData;
            }

            UpdateButtons();
        }

        private void ButtonNext_Click(object sender, EventArgs e)
        {
            string name = TabControl1.SelectedTab.Name;
            if (name == TabPageProduct.Name)
            {
                if (RadioButtonCopyrightProductSaveToDB.Checked)
                {
                    Mode = ProductFamily.SaveToDB;
                }
                else if (RadioButtonCopyrightProductODataDB.Checked)
                {
                    Mode = ProductFamily.ODataDB;
                }
                else if (RadioButtonCopyrightProductRealTimeToDB.Checked)
                {
                    Mode = ProductFamily.RealTimeToDB;
                }
                else if (RadioButtonCopyrightProductRealTimeToExcel.Checked)
                {
                    Mode = ProductFamily.RealTimeToExcel;
                }
                else if (RadioButtonCopyrightProductGwebcmd.Checked)
                {
                    Mode = ProductFamily.gwebcmd;
                }
                else if (RadioButtonCopyrightProductGsqlcmd.Checked)
                {
                    Mode = ProductFamily.gsqlcmd;
                }
                else if (RadioButtonCopyrightProductMarketDataDownloader.Checked)
                {
                    Mode = ProductFamily.MarketDataDownloader;
                }
                else
                {
                    Mode = ProductFamily.SaveToDB;
                }

                SetProduct();
                LoadLanguage(true);
            }
            else if (name == TabPageProductCode.Name)
            {
                TabControl1.SelectedIndex = checked(TabControl1.SelectedIndex + 1);
            }
            else if (name == TabPageUserData.Name)
            {
                TextBoxRegMailFrom.Text = TextBoxEmail.Text;
                TextBoxRegMailMessage.Text = GetMailBody();
                if (RadioButtonRegisterByEmail.Checked)
                {
                    TableLayoutPanelRegMail.Visible = true;
                    LabelPage2Important.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, SourcePage2ImportantText, TextBoxEmail.Text);
                }
                else
                {
                    TableLayoutPanelRegMail.Visible = false;
                    LocalizationManager.AddString("RegisterOnlineBeforeSubmit", @"The registration will be processed online.\r\n\r\nYour activation code will be also emailed back to {0}. Please make sure that the email address is valid.");
                    LabelPage2Important.Text = LocalizationManager.GetString("RegisterOnlineBeforeSubmit", TextBoxEmail.Text);
                }

                if (DbRegRegistry.ProductCode == GetProductCode() && DbRegRegistry.RegistrationCode == GetRegistrationCode() && TextBoxEmail.Text == DbRegRegistry.email && TextBoxCountry.Text == DbRegRegistry.Country && TextBoxState.Text == DbRegRegistry.State && CheckBoxSubscribe.Checked == (DbRegRegistry.Subscribe == 1) && IsRegistryCodeOK())
                {
                    TabControl1.SelectedTab = TabPageFinish;
                    TextBoxRegistrationCode.Text = DbRegRegistry.RegistrationCode;
                    TextBoxActivationCode.Text = DbRegRegistry.ActivationCode;
                }
                else
                {
                    TabControl1.SelectedIndex = checked(TabControl1.SelectedIndex + 1);
                    if (TextBoxRegistrationCode.Text != GetRegistrationCode())
                    {
                        TextBoxRegistrationCode.Text = GetRegistrationCode();
                        TextBoxActivationCode.Text = null;
                    }
                }
            }
            else if (name == TabPageVerifyData.Name)
            {
                if (string.IsNullOrEmpty(TextBoxActivationCode.Text))
                {
                    if (RadioButtonRegisterByEmail.Checked)
                    {
                        SendMail();
                    }
                    else
                    {
                        string activationCode = RegisterOnline();
                        if (!string.IsNullOrEmpty(activationCode))
                        {
                            TextBoxActivationCode.Text = activationCode;
                            SaveRegData(true);
                            ShowFinishInfo();
                            TabControl1.SelectedIndex = checked(TabControl1.SelectedIndex + 1);
                        }
                    }
                }

                TabControl1.SelectedIndex = checked(TabControl1.SelectedIndex + 1);
            }
            else if (name == TabPageActivationCode.Name)
            {
                SaveRegData(true);
                ShowFinishInfo();
                TabControl1.SelectedIndex = checked(TabControl1.SelectedIndex + 1);
            }

            UpdateButtons();
        }

        internal static bool IsRegistryCodeOK()
        {
            string productCode = DbRegRegistry.ProductCode;
            string registrationCode = DbRegRegistry.RegistrationCode;
            string activationCode = DbRegRegistry.ActivationCode;
            bool result;
            if (!string.IsNullOrEmpty(productCode) && !string.IsNullOrEmpty(registrationCode) && !string.IsNullOrEmpty(activationCode))
            {
                result = ACode.Verify(registrationCode, activationCode) && RCode.Verify(productCode, registrationCode, DbRegRegistry.Licensee);
            }
            else
            {
                result = false;
            }

            return result;
        }

        private void RadioButtonExpressEdition_CheckedChanged(object sender, EventArgs e)
        {
            var rb = (RadioButton)sender;
            if (rb.Checked)
            {
                if (!MaskedTextBoxCode.MaskFull)
                {
                    MaskedTextBoxCode.Text = "";
                }

                MaskedTextBoxCode.Enabled = false;
                CheckProductCode();
                UpdateButtons();
            }
        }

        private void RadioButtonCopyrightEE_CheckedChanged(object sender, EventArgs e)
        {
            var rb = (RadioButton)sender;
            if (rb.Checked)
            {
                MaskedTextBoxCode.Enabled = true;
                MaskedTextBoxCode.SelectionStart = 0;
                MaskedTextBoxCode.Select();
                CheckProductCode();
                UpdateButtons();
            }
        }

        private void CheckProductCode()
        {
            if (RadioButtonExpressEdition.Checked)
            {
                IsProductCodeOK = true;
                LabelCopyrightCheckProductCode.Text = "";
            }
            else
            {
                IsProductCodeOK = false;
                if (MaskedTextBoxCode.MaskFull)
                {
                    try
                    {
                        var P = new PCode(MaskedTextBoxCode.Text);
                        if (P.VerifyCode())
                        {
                            switch (P.Product)
                            {
                                case (int)ProductEditionCode.SaveToDB_Enterprise:
                                case (int)ProductEditionCode.RealTimeToDB_Enterprise:
                                case (int)ProductEditionCode.RealTimeToExcel_Enterprise:
                                case (int)ProductEditionCode.gsqlcmd_Enterprise:
                                case (int)ProductEditionCode.gwebcmd_Enterprise:
                                case (int)ProductEditionCode.ODataDB_Unlimited:
                                case (int)ProductEditionCode.MarketDataDownloader_Enterprise:
                                    {
                                        IsProductCodeOK = RadioButtonCopyrightEE.Checked;
                                        break;
                                    }
                                case (int)ProductEditionCode.RealTimeToDB_Standard:
                                case (int)ProductEditionCode.RealTimeToExcel_Standard:
                                case (int)ProductEditionCode.ODataDB_Enterprise_200:
                                    {
                                        IsProductCodeOK = RadioButtonCopyrightSE.Checked;
                                        break;
                                    }

                                case (int)ProductEditionCode.SaveToDB_Personal:
                                case (int)ProductEditionCode.RealTimeToDB_Personal:
                                case (int)ProductEditionCode.RealTimeToExcel_Personal:
                                case (int)ProductEditionCode.gsqlcmd_Personal:
                                case (int)ProductEditionCode.gwebcmd_Personal:
                                case (int)ProductEditionCode.ODataDB_Enterprise_20:
                                case (int)ProductEditionCode.MarketDataDownloader_Personal:
                                    {
                                        IsProductCodeOK = RadioButtonCopyrightPE.Checked;
                                        break;
                                    }
                            }
                        }
                    }
                    catch (ArgumentException ex)
                    {
                        ProjectData.SetProjectError(ex);
                        ArgumentException arg = ex;
                        ProjectData.ClearProjectError();
                    }

                    if (IsProductCodeOK)
                    {
                        LabelCopyrightCheckProductCode.Text = "√";
                        LabelCopyrightCheckProductCode.ForeColor = System.Drawing.Color.Green;
                    }
                    else
                    {
                        System.Threading.Thread.Sleep(1000);
                        LabelCopyrightCheckProductCode.Text = LocalizationManager.GetString("Not valid");
                        LabelCopyrightCheckProductCode.ForeColor = System.Drawing.Color.Red;
                    }
                }
                else
                {
                    LabelCopyrightCheckProductCode.Text = "";
                }
            }
        }

        private void MaskedTextBoxCode_TextChanged(object sender, EventArgs e)
        {
            CheckProductCode();
            UpdateButtons();
        }

        private void LinkPurchase_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            string pageId;
            switch (Mode)
            {
                case ProductFamily.SaveToDB:
                    {
                        pageId = "savetodb_purchase";
                        break;
                    }

                case ProductFamily.ODataDB:
                    {
                        pageId = "odatadb_buy";
                        break;
                    }

                case ProductFamily.RealTimeToDB:
                    {
                        pageId = "realtimetodb_buy";
                        break;
                    }

                case ProductFamily.RealTimeToExcel:
                    {
                        pageId = "realtimetoexcel_buy";
                        break;
                    }

                case ProductFamily.gwebcmd:
                    {
                        pageId = "gwebcmd_buy";
                        break;
                    }

                case ProductFamily.gsqlcmd:
                    {
                        pageId = "gsqlcmd_buy";
                        break;
                    }

                case ProductFamily.MarketDataDownloader:
                    {
                        pageId = "marketdatadownloader_buy";
                        break;
                    }

                default:
                    {
                        pageId = "savetodb_purchase";
                        break;
                    }
            }

            DbWebPages.OpenWebPage(pageId);
        }

        private void LinkCompareEditions_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            if (File.Exists(AppHelp.HelpFile))
            {
                AppHelp.ShowHelp(null, HelpNavigator.TopicId, "1027");
            }
            else
            {
                string pageId;
                switch (Mode)
                {
                    case ProductFamily.SaveToDB:
                        {
                            pageId = "savetodb_comparison";
                            break;
                        }

                    case ProductFamily.ODataDB:
                        {
                            pageId = "odatadb_comparison";
                            break;
                        }

                    case ProductFamily.RealTimeToDB:
                        {
                            pageId = "realtimetodb_comparison";
                            break;
                        }

                    case ProductFamily.RealTimeToExcel:
                        {
                            pageId = "realtimetoexcel_comparison";
                            break;
                        }

                    case ProductFamily.gwebcmd:
                        {
                            pageId = "gwebcmd_comparison";
                            break;
                        }

                    case ProductFamily.gsqlcmd:
                        {
                            pageId = "gsqlcmd_comparison";
                            break;
                        }

                    case ProductFamily.MarketDataDownloader:
                        {
                            pageId = "marketdatadownloader_comparison";
                            break;
                        }

                    default:
                        {
                            pageId = "savetodb_comparison";
                            break;
                        }
                }

                DbWebPages.OpenWebPage(pageId);
            }
        }

        private string GetProductCode()
        {
            return RadioButtonExpressEdition.Checked ? ExpressCode : MaskedTextBoxCode.Text;
        }

        private string ExpressCode;

        private bool IsProductCodeOK;

        private bool IsActivationCodeOK;

        private bool IsExpressEnabled;

        private bool FieldsFilled()
        {
            return IsProductCodeOK & !string.IsNullOrEmpty(TextBoxFirstName.Text) & !string.IsNullOrEmpty(TextBoxLastName.Text) & !string.IsNullOrEmpty(TextBoxEmail.Text) & !string.IsNullOrEmpty(TextBoxCompany.Text) & !string.IsNullOrEmpty(TextBoxCountry.Text) & CheckBoxAgreement.Checked;
        }

        private void TextBoxPage1_TextChanged(object sender, EventArgs e)
        {
            UpdateButtons();
            ChangeCheckMark((TextBox)sender);
        }

        private void ChangeCheckMark(TextBox textBox)
        {
            int row = TableLayoutPanelUserData.GetRow(textBox);
            int column = TableLayoutPanelUserData.GetColumn(textBox);
            var label = (Label)TableLayoutPanelUserData.GetControlFromPosition(checked(column + 1), row);
            if (label != null)
            {
                if (string.IsNullOrEmpty(textBox.Text))
                {
                    label.Text = "*";
                    label.ForeColor = System.Drawing.Color.Red;
                }
                else
                {
                    label.Text = "√";
                    label.ForeColor = System.Drawing.Color.Green;
                }
            }
        }

        private void CheckBoxAgreement_CheckedChanged(object sender, EventArgs e)
        {
            UpdateButtons();
        }

        private void TextBoxEmail_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            var textBox = (TextBox)sender;
            if (!string.IsNullOrEmpty(textBox.Text))
            {
                var objRegex = new System.Text.RegularExpressions.Regex(@"^[\w-\.]+@([\w-]+\.)+[\w-]{2,4}$", System.Text.RegularExpressions.RegexOptions.Compiled | System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                if (!objRegex.IsMatch(textBox.Text))
                {
                    e.Cancel = true;
                    Interaction.MsgBox(LocalizationManager.GetString("Email address must be valid email address format.\\r\\nFor example 'someone@example.com'"), MsgBoxStyle.Exclamation);
                }
                else
                {
                    ChangeCheckMark(textBox);
                }
            }
            else
            {
                ChangeCheckMark(textBox);
            }
        }

        private void LinkLabelPrivacy_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            DbWebPages.OpenWebPage("privacy.htm");
        }

        private string GetRegistrationCode()
        {
            return RCode.Code(GetProductCode(), GetLicensee());
        }

        private string GetLicensee()
        {
            return Strings.Trim(TextBoxFirstName.Text) + " " + Strings.Trim(TextBoxLastName.Text) + " " + Strings.Trim(TextBoxCompany.Text);
        }

        private void TextBoxActivationCode_TextChanged(object sender, EventArgs e)
        {
            CheckActivationCode();
            if (!string.IsNullOrEmpty(((TextBox)sender).Text) && !IsActivationCodeOK)
            {
                Interaction.MsgBox(LocalizationManager.GetString("The activation code is wrong. Please check both codes."), MsgBoxStyle.Exclamation);
            }

            UpdateButtons();
        }

        private void CheckActivationCode()
        {
            if (!string.IsNullOrEmpty(TextBoxActivationCode.Text))
            {
                try
                {
                    IsActivationCodeOK = ACode.Verify(GetRegistrationCode(), TextBoxActivationCode.Text);
                }
                catch (ArgumentException ex)
                {
                    ProjectData.SetProjectError(ex);
                    ArgumentException arg = ex;
                    IsActivationCodeOK = false;
                    ProjectData.ClearProjectError();
                }
            }
            else
            {
                IsActivationCodeOK = false;
            }
        }

        private void ShowFinishInfo()
        {
            string licensee = Strings.Trim(TextBoxFirstName.Text) + " " + Strings.Trim(TextBoxLastName.Text);
            string company = Strings.Trim(TextBoxCompany.Text);
            if (Mode == ProductFamily.ODataDB)
            {
                if (RadioButtonCopyrightEE.Checked)
                {
                    LabelCopyrightAbout.Text = ProductFamilyName + " Enterprise Unlimited " + ProductFamilyVersion;
                }
                else if (RadioButtonCopyrightSE.Checked)
                {
                    LabelCopyrightAbout.Text = ProductFamilyName + " Enterprise 200 Users " + ProductFamilyVersion;
                }
                else if (RadioButtonCopyrightPE.Checked)
                {
                    LabelCopyrightAbout.Text = ProductFamilyName + " Enterprise 20 Users " + ProductFamilyVersion;
                }
                else
                {
                    LabelCopyrightAbout.Text = ProductFamilyName + " Express " + ProductFamilyVersion;
                }
            }
            else if (RadioButtonCopyrightEE.Checked)
            {
                LabelCopyrightAbout.Text = ProductFamilyName + " Enterprise " + ProductFamilyVersion;
            }
            else if (RadioButtonCopyrightSE.Checked)
            {
                LabelCopyrightAbout.Text = ProductFamilyName + " Standard " + ProductFamilyVersion;
            }
            else if (RadioButtonCopyrightPE.Checked)
            {
                LabelCopyrightAbout.Text = ProductFamilyName + " Personal " + ProductFamilyVersion;
            }
            else
            {
                LabelCopyrightAbout.Text = ProductFamilyName + " Express " + ProductFamilyVersion;
            }

            LabelCopyrightExpire.Text = LocalizationManager.GetString("This copy is licensed to{2}{2}{0}{2}{2}{1}", licensee, company, "\r\n");
        }

        private static string CodeForMail(string value)
        {
            if (value is null)
            {
                return value;
            }
            else
            {
                return Uri.EscapeDataString(value);
            }
        }

        private string PackRegData()
        {
            var message = new System.Text.StringBuilder();
            message.AppendFormat("version={0}&", CodeForMail(ProductFamilyVersion));
            message.AppendFormat("code={0}&", CodeForMail(GetRegistrationCode()));
            message.AppendFormat("firstname={0}&", CodeForMail(TextBoxFirstName.Text));
            message.AppendFormat("lastname={0}&", CodeForMail(TextBoxLastName.Text));
            message.AppendFormat("email={0}&", CodeForMail(TextBoxEmail.Text));
            message.AppendFormat("role={0}&", Mode == ProductFamily.SaveToDB ? CodeForMail(ListBoxRole.Text) : "");
            message.AppendFormat("company={0}&", CodeForMail(TextBoxCompany.Text));
            message.AppendFormat("country={0}&", CodeForMail(TextBoxCountry.Text));
            message.AppendFormat("state={0}&", CodeForMail(TextBoxState.Text));
            message.AppendFormat("language={0}&", CodeForMail(LocalizationManager.CultureInfo.Name));
            message.AppendFormat("subscribe={0}", CheckBoxSubscribe.Checked ? 1 : 0);
            return message.ToString();
        }
        private string GetMailBody()
        {
            return string.IsNullOrEmpty(GetRegistrationCode()) ? null : PackRegData() + "&text=\n";
        }
        private void SendMail()
        {
            // Send mail via mail agent
            string text = "From: <" + TextBoxEmail.Text + ">\n" + "To: <reg@vendor.example>;<reg2@vendor.example>\n" + "Subject: " + ProductFamilyName + " Registration\n" + "Content-Type: text/plain\n" + "Content-Transfer-Encoding: 7-bit\n" + "X-Priority: 3\n" + "X-MSMail-Priority : Normal\n" + "X-Unsent: 1\n" + "\n" + GetMailBody() + "\n\n";

            // Prepare temp mail file
            string fileName = Path.ChangeExtension(Path.GetTempFileName(), ".eml");
            File.WriteAllText(fileName, text);

            // Open temp mail file via mail agent
            try
            {
                Process.Start(fileName);
                System.Threading.Thread.Sleep(4000);
            }
            catch (System.ComponentModel.Win32Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var obex = ex;
                Interaction.MsgBox(obex.Message, MsgBoxStyle.Exclamation, ProductFamilyName + " SendMail");
                ProjectData.ClearProjectError();
            }
            catch (FileNotFoundException ex)
            {
                ProjectData.SetProjectError(ex);
                var obex = ex;
                ProjectData.ClearProjectError();
            }
            finally
            {
                File.Delete(fileName);
            }
        }

        private string RegisterOnline()
        {
            string result;
            string url = "http://www.vendor.example/reg/reg.php";
            var uri = new Uri(url);
            string data = PackRegData();
            string response = string.Empty;
            System.Net.HttpStatusCode status;
            int iTry = 1;
            while (true)
            {
                status = NetHelper.Download(uri, data, ref response);
                if (status == System.Net.HttpStatusCode.OK)
                {
                    break;
                }
                else if (Interaction.MsgBox(LocalizationManager.GetString(@"It is an error occurred during connection.\r\nCheck your internet connection."), MsgBoxStyle.OkCancel | MsgBoxStyle.YesNo | MsgBoxStyle.Critical | MsgBoxStyle.Question) != MsgBoxResult.Retry)
                {
                    return null;
                }
                else if (checked(iTry += 1) > 3)
                {
                    break;
                }
            }

            if (status != System.Net.HttpStatusCode.OK)
            {
                Interaction.MsgBox(LocalizationManager.GetString(@"It is an error occurred during connection.\r\nTry later, please."), MsgBoxStyle.Exclamation);
                result = null;
            }
            else
            {
                result = response;
            }

            return result;
        }

        private void ButtonSaveRegistrationForAllUsers_Click(object sender, EventArgs e)
        {
            if (!AdminHelper.IsRunAsAdmin())
            {
                AdminHelper.RestartAsAdmin(Mode.ToString() + " " + ProductFamilyVersion + " /allusers");
            }
            else
            {
                CopyAllUsers();
            }
        }

        private void CopyAllUsers()
        {
            if (!AdminHelper.IsRunAsAdmin())
            {
                Interaction.MsgBox(LocalizationManager.GetString("Administrator rights are required to set the registration for all users"), MsgBoxStyle.Exclamation, Text);
            }
            else
            {
                DbRegRegistry.SetAllUsers();
                string message = null;
                CopyAllUsersReg(ref message);
                if (string.IsNullOrEmpty(message))
                {
                    message = LocalizationManager.GetString("The registration has been successfully set for all users");
                }

                Interaction.MsgBox(message, MsgBoxStyle.Information, Text);
            }
        }

        private void CopyAllUsersReg(ref string message)
        {
            if (Environment.Is64BitOperatingSystem)
            {
                string DirName = InstallerHelper.GetAssemblyDirectory();
                string FileName = Path.Combine(DirName, ProductFamilyName.Replace(" ", "") + ".reg");
                string fileArgs = "export \"" + DbRegRegistry.MachineKeyName + "\" \"" + FileName + "\" /y";
                string fileName = InstallerHelper.GetReg();
                if (InstallerHelper.ExecuteProcess(fileName, fileArgs, DirName, ref message))
                {
                    if (Environment.Is64BitProcess)
                    {
                        fileName = InstallerHelper.GetReg32();
                    }
                    else
                    {
                        fileName = InstallerHelper.GetReg64();
                    }

                    fileArgs = "import \"" + FileName + "\"";
                    InstallerHelper.ExecuteProcess(fileName, fileArgs, DirName, ref message);
                }
            }
        }

        private void ShowHelp()
        {
            var productFamily = Mode;
            if (TabControl1.SelectedTab.Name == TabPageProduct.Name)
            {
                if (RadioButtonCopyrightProductSaveToDB.Checked)
                {
                    productFamily = ProductFamily.SaveToDB;
                }
                else if (RadioButtonCopyrightProductODataDB.Checked)
                {
                    productFamily = ProductFamily.ODataDB;
                }
                else if (RadioButtonCopyrightProductRealTimeToDB.Checked)
                {
                    productFamily = ProductFamily.RealTimeToDB;
                }
                else if (RadioButtonCopyrightProductRealTimeToExcel.Checked)
                {
                    productFamily = ProductFamily.RealTimeToExcel;
                }
                else if (RadioButtonCopyrightProductGwebcmd.Checked)
                {
                    productFamily = ProductFamily.gwebcmd;
                }
                else if (RadioButtonCopyrightProductGsqlcmd.Checked)
                {
                    productFamily = ProductFamily.gsqlcmd;
                }
                else if (RadioButtonCopyrightProductMarketDataDownloader.Checked)
                {
                    productFamily = ProductFamily.MarketDataDownloader;
                }
                else
                {
                    productFamily = ProductFamily.SaveToDB;
                }
            }
            else if (File.Exists(AppHelp.HelpFile))
            {
                AppHelp.ShowHelp(null, HelpNavigator.TopicId, "1003");
                return;
            }

            string pageId;
            switch (productFamily)
            {
                case ProductFamily.SaveToDB:
                    {
                        pageId = "savetodb_helpreg";
                        break;
                    }

                case ProductFamily.ODataDB:
                    {
                        pageId = "odatadb_helpreg";
                        break;
                    }

                case ProductFamily.RealTimeToDB:
                    {
                        pageId = "realtimetodb_helpreg";
                        break;
                    }

                case ProductFamily.RealTimeToExcel:
                    {
                        pageId = "realtimetoexcel_helpreg";
                        break;
                    }

                case ProductFamily.gwebcmd:
                    {
                        pageId = "gwebcmd_helpreg";
                        break;
                    }

                case ProductFamily.gsqlcmd:
                    {
                        pageId = "gsqlcmd_helpreg";
                        break;
                    }

                case ProductFamily.MarketDataDownloader:
                    {
                        pageId = "marketdatadownloader_helpreg";
                        break;
                    }

                default:
                    {
                        pageId = "savetodb_helpreg";
                        break;
                    }
            }

            DbWebPages.OpenWebPage(pageId);
        }

        private void Form_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            ShowHelp();
            e.Cancel = true;
        }

        private void Form_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            ShowHelp();
            hlpevent.Handled = true;
        }

        private void ButtonHelp_Click(object sender, EventArgs e)
        {
            ShowHelp();
        }

        internal enum ProductFamily
        {
            NotInitialized = 0,
            SaveToDB = 1,
            RealTimeToDB = 2,
            RealTimeToExcel = 3,
            gwebcmd = 4,
            gsqlcmd = 5,
            ODataDB = 6,
            MarketDataDownloader = 7
        }

        internal enum ProductEditionCode
        {
            NotInitialized = 0,
            SaveToDB_Express = 100,
            SaveToDB_Enterprise = 101,
            SaveToDB_Personal = 102,
            RealTimeToDB_Express = 120,
            RealTimeToDB_Personal = 121,
            RealTimeToDB_Standard = 122,
            RealTimeToDB_Enterprise = 124,
            RealTimeToExcel_Express = 145,
            RealTimeToExcel_Personal = 146,
            RealTimeToExcel_Standard = 147,
            RealTimeToExcel_Enterprise = 149,
            gwebcmd_Express = 155,
            gwebcmd_Enterprise = 156,
            gwebcmd_Personal = 157,
            gsqlcmd_Express = 151,
            gsqlcmd_Enterprise = 152,
            gsqlcmd_Personal = 153,
            ODataDB_Express = 168,

            /// <summary>
            /// ODataDB Enterprise, 20 simultaneous users
            /// </summary>
            ODataDB_Enterprise_20 = 169,
            ODataDB_Enterprise_200 = 172,
            ODataDB_Unlimited = 174,
            MarketDataDownloader_Personal = 181,
            MarketDataDownloader_Enterprise = 182
        }
        
        private sealed class NativeMethods
        {
            internal const uint BCM_SETSHIELD = 0x1604;
            [System.Runtime.InteropServices.DllImport("user32", EntryPoint = "SendMessage", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
            public static extern IntPtr SendMessage(IntPtr hWnd, uint Msg, IntPtr wParam, IntPtr lParam);

            private NativeMethods()
            {
            }
        }
    }
}
