' Shows the workbook sheets for the current connection and lets the user pick a framework
' language. Reload binds the grid and combo box once, then on each call refills the shared sheet
' list from the server's workbook file and checks it against the database. Confirm writes the
' chosen culture back into the shared connection data.
Imports Galtario.Core
Imports Galtario.Data
Imports System.ComponentModel
Imports System.Globalization

Public Class PageMakeWorkbook

#Region " Members "

    Friend ReadOnly Property LanguageList As New BindingList(Of CultureInfo)

#End Region

#Region " Methods "

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Overrides Sub AutoResize()
        FormService.ResizeFormByDataGridView(Me.ParentForm, Me.TableMakeWorkbook)
    End Sub

    Friend Overrides Function Confirm() As Boolean
        ' The combo box is bound to LanguageList, so its selection is a CultureInfo; the page
        ' always confirms.
        ConnectionData.DataCultureInfo = DirectCast(Me.ComboBoxFrameworkLanguage.SelectedItem, CultureInfo)
        Return True
    End Function

    Friend Overrides Sub Reload()
        ' The step starts incomplete and is completed only by the scan at the end.
        StepComplete = False

        ' An unset DataSource marks the first load; later reloads skip the binding setup.
        If Me.TableMakeWorkbook.DataSource Is Nothing Then
            ' set the data binding on the first load
            Me.TableMakeWorkbook.AutoGenerateColumns = False
            Me.TableMakeWorkbook.DataSource = ConnectionData.SheetObjectInfoList
            Me.ComboBoxFrameworkLanguage.DataSource = Me.LanguageList
            Me.ComboBoxFrameworkLanguage.DisplayMember = "DisplayName"
            Me.ComboBoxFrameworkLanguage.ValueMember = "TwoLetterISOLanguageName"

            Dim englishFound As Boolean = False
            For Each culture As CultureInfo In LocalizationManager.InstalledCultures()
                Me.LanguageList.Add(culture)
                If String.Equals(culture.TwoLetterISOLanguageName, "en", StringComparison.OrdinalIgnoreCase) Then
                    englishFound = True
                End If
            Next
            ' An English entry is added at the front when no installed culture has the two-letter
            ' name "en".
            If Not englishFound Then
                Me.LanguageList.Insert(0, New CultureInfo("en-Us"))
            End If
            ' Mono's combo box does not move to the first item added to its empty data source.
            If Me.ComboBoxFrameworkLanguage.SelectedIndex < 0 Then Me.ComboBoxFrameworkLanguage.SelectedIndex = 0
        Else
            ' Clearing first keeps sheets from an earlier load from being listed twice.
            ConnectionData.SheetObjectInfoList.Clear()
        End If

        ManageFramework.LoadWorkbookSheetsFromFile(ConnectionData.Connection.Provider.Server,
                                                   ConnectionData.SheetObjectInfoList)

        ManageFramework.UpdateObjectInfoFromDatabase(ConnectionData.Connection,
                                                     ConnectionData.SheetObjectInfoList)

        ' A single found sheet is enough to complete the step.
        For Each sheet As DbSheetConfig In ConnectionData.SheetObjectInfoList
            If sheet.Found Then
                StepComplete = True
                Exit For
            End If
        Next
    End Sub

#End Region

End Class
