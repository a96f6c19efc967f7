Imports Galtario.Forms
Imports Galtario.Forms.FormService
Imports Galtario.Globalization.LocalizationManager
Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' Wizard page that lists the workbook objects and lets the user choose the workbook language.
''' </summary>
Public Class PageMakeWorkbook

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Auto resize the form based on the content of the grid.
    ''' </summary>    
    Friend Overrides Sub AutoResize()
        FormService.ResizeFormByDataGridView(Me.ParentForm, TableMakeWorkbook)
    End Sub

    ''' <summary>
    ''' Push the values from the page to the status object
    ''' </summary>    
    Friend Overrides Function Confirm() As Boolean
        Me.ConnectionData.DataCultureInfo = ComboBoxFrameworkLanguage.SelectedItem
        Return True
    End Function

    ''' <summary>
    ''' Load information from status object when the page loads.
    ''' </summary>
    Friend Overrides Sub Reload()
        ' Reset on every load, so the step is complete only if this load finds an object; an empty
        ' sheet list leaves it incomplete.
        Me.StepComplete = False
        'Only (re)load if needed.
        If Me.TableMakeWorkbook.DataSource Is Nothing Then
            ' Turned off so the grid shows only the four designer columns, bound by their
            ' DataPropertyName.
            Me.TableMakeWorkbook.AutoGenerateColumns = False
            Me.TableMakeWorkbook.DataSource = Me.ConnectionData.SheetObjectInfoList
            'Make the language combobox
            Me.ComboBoxFrameworkLanguage.DataSource = Me.LanguageList
            Me.ComboBoxFrameworkLanguage.DisplayMember = "DisplayName"
            Me.ComboBoxFrameworkLanguage.ValueMember = "TwoLetterISOLanguageName"
            'Look for the default language
            Dim MS_EN_CultureFound As Boolean = False
            For Each Culture As CultureInfo In InstalledCultures()
                Me.LanguageList.Add(Culture)
                ' Any English variant counts, since only the two-letter name is compared.
                If String.Equals(Culture.TwoLetterISOLanguageName, "en", StringComparison.OrdinalIgnoreCase) Then
                    MS_EN_CultureFound = True
                End If
            Next
            If Not MS_EN_CultureFound Then
                ' This keeps LanguageList from being empty, so Confirm always has a culture to
                ' take.
                Me.LanguageList.Insert(0, New CultureInfo("en-Us"))
            End If
        Else
            ' A bound grid means the page was loaded before; the list is cleared in place to keep
            ' the binding, and the language list is not rebuilt, so no cultures are duplicated.
            Me.ConnectionData.SheetObjectInfoList.Clear()
        End If
        'Load the sheet information
        ManageFramework.LoadWorkbookSheetsFromFile(Me.ConnectionData.Connection.Provider.Server, Me.ConnectionData.SheetObjectInfoList)
        'Update the information from the database.
        ManageFramework.UpdateObjectInfoFromDatabase(Me.ConnectionData.Connection, Me.ConnectionData.SheetObjectInfoList)
        'Flag the step as complete if any of the objects was found.
        For Each item As DbSheetConfig In Me.ConnectionData.SheetObjectInfoList
            If item.Found Then
                Me.StepComplete = True
                Return
            End If
        Next
    End Sub

    Friend ReadOnly Property LanguageList As BindingList(Of CultureInfo) = New BindingList(Of CultureInfo)

End Class
