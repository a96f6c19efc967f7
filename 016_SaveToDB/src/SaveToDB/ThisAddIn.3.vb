Imports System.IO
Imports System.Runtime.InteropServices
Imports Galtario.ExcelRibbon
Imports Galtario.Globalization

Namespace SaveToDB
Partial Public Class ThisAddIn

	''' <summary>
	''' Used to control debug tracing in the add-in. The DebugThisAddin switch may be 
	''' set in the config file.
	''' </summary>
	Friend Shared WithEvents DebugEvents As New Diagnostics.BooleanSwitch _
		("DebugThisAddin", "Debug ThisAddin Events")

	''' <summary>
	''' Used to test event handlers. This will make group DbView active
	''' </summary>
	<Conditional("DEBUG")> _
	Private Sub DebugActivateRibbonAtStartup()
		DbExcelEvents.DbRibbonUpdate.ActivateTab()
	End Sub

#Region " Language Initialization "

	Private Shared Sub DeleteLogFile()

		Galtario.Data.WebAuth.WebAuthSecurity.Salt.Clear()
		Galtario.Data.WebAuth.WebAuthSecurity.IV.Clear()
		Galtario.Data.WebAuth.WebAuthSecurity.Password.Clear()

		' From here on any error is skipped silently, so a missing path or a locked log file
		' leaves the file in place and startup continues. The three Clear calls above run before
		' this line, so an error there still propagates.
		On Error Resume Next
		Dim execFullPath As New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase)
		Dim addInPath As String = Path.GetDirectoryName(execFullPath.LocalPath)
		Dim logPath As String = addInPath & "\" & "SaveToDB.log"

		If File.Exists(logPath) Then
			File.Delete(logPath)
		End If

	End Sub

	''' <summary>
	''' Loads a new language for the AddInControls
	''' </summary>
	''' <param name="addInCultureInfo">An empty CultureInfo object which will contain the selected language</param>
	''' <remarks>As addInCultureInfo is passed by ref you should likely pass a module or
	''' form level variable into this function</remarks>
	Friend Shared Sub LoadLanguage(ByRef addInCultureInfo As Globalization.CultureInfo)

		Dim displayLanguage As String

		displayLanguage = AppReg.DbRegistry.DisplayLanguage
		' The culture is rebuilt only when none exists or the name differs ignoring case, so
		' "en-us" against "en-US" keeps the current object.
		If addInCultureInfo Is Nothing OrElse Not String.Equals( _
			addInCultureInfo.Name, displayLanguage, StringComparison.OrdinalIgnoreCase) Then
			' Add-In language differs from CultureInfo
			addInCultureInfo = LocalizationManager.GetCultureInfoByName(displayLanguage, AddInGlobal.ExcelCultureInfo)
		End If

		'Load help for the selected language
		Dim execFullPath As New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase)
		Dim addInPath As String = Path.GetDirectoryName(execFullPath.LocalPath)

		Galtario.Help.AppHelp.Load(addInPath & "\Help", Path.GetFileNameWithoutExtension(execFullPath.LocalPath), addInCultureInfo)

		'set the location of the translation files
		LocalizationManager.Path = addInPath & "\Languages"
		'Set the installation date
		Try
			Dim d As New DirectoryInfo(LocalizationManager.Path)
			' The install date is the creation time of the Languages folder. Only IO and security
			' exceptions are swallowed, leaving InstallDate unchanged; any other exception
			' propagates.
			AppReg.DbRegFunctions.InstallDate = d.CreationTime
		Catch ex As IO.IOException
		Catch ex As Security.SecurityException
		End Try

		'Load the translation files
		LocalizationManager.Load(addInCultureInfo)

		' Runs after the translation files are loaded so the app module sees the selected
		' language.
		ExcelApp.DbApp.LoadLanguage()

	End Sub

#End Region

	' 1.2 : Ribbon is built here to be able to show an error message
	'		and avoid being disabled
	Protected Overrides Function CreateRibbonExtensibilityObject() As Microsoft.Office.Core.IRibbonExtensibility

		'Delete the old log file
		DeleteLogFile()

		'Initialize globals
		AddInGlobal.DataComplete = False

		'Create the ribbon
		MyRibbon = New DbExcelEvents.RibbonSaveToDB("RibbonSaveToDB.xml")
		MyRibbon.MyGetCustomUI = New MyGetCustomUI(AddressOf Me.GetCustomUI)
		'Set the application to the ribbon
		MyRibbon.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Excel.Application)(GetType(Microsoft.Office.Interop.Excel.Application), "Application")
		' Show only my group
		MyRibbon.GroupInfo.Visible = False
		MyRibbon.GroupSaveToDB.Visible = True

		'Hide help and language controls that appear in the Tableviews ribbons
		MyRibbon.ButtonTableViewsCheckUpdates.Visible = False
		MyRibbon.MenuTableViewsLanguage.Visible = False

		With MyRibbon
			' Array order follows the control numbering, 1 through 6.
			.ComboBoxParameters = New MyRibbonControl() _
				{.ComboBoxParameter1, .ComboBoxParameter2, .ComboBoxParameter3, .ComboBoxParameter4, .ComboBoxParameter5, .ComboBoxParameter6}
			.DropDownParameters = New MyRibbonControl() _
				{.DropDownParameter1, .DropDownParameter2, .DropDownParameter3, .DropDownParameter4, .DropDownParameter5, .DropDownParameter6}
		End With

		'Set the default Add-In language
		AddInGlobal.ExcelCultureInfo = New Globalization.CultureInfo(MyRibbon.Application.LanguageSettings(Microsoft.Office.Core.MsoAppLanguageID.msoLanguageIDUI))

		'Startup the Add-In
		Galtario.ExcelEvents.ExcelEvents.Startup(MyRibbon.Application)

		' Startup Db Events modules
		DbExcelEvents.DbRibbonUpdate.Startup(MyRibbon)
		DbExcelEvents.DbRibbonEvents.Startup(MyRibbon)
		DbExcelEvents.DbExcelEvents.Startup(MyRibbon)

		'Register the events for tableviews ribbon
		TableViews.DvExcelEvents.DvRibbonUpdate.Startup(MyRibbon)
		TableViews.DvExcelEvents.DvRibbonEvents.Startup(MyRibbon)
		TableViews.DvExcelEvents.DvExcelEvents.Startup(MyRibbon)

		' App startup
		ExcelApp.DbApp.Startup(MyRibbon.Application)

		'Load Add-In language
		With MyRibbon
			' AddInCultureInfo is a property passed ByRef, so Visual Basic copies the chosen
			' culture back into MyRibbon after the call. ExcelCultureInfo must be set before this
			' line because LoadLanguage uses it as the fallback culture.
			LoadLanguage(.AddInCultureInfo)
		End With

		' Update ribbon info
		DbExcelEvents.DbRibbonUpdate.UpdateRibbonInfo()

		' Reload TableViews options
		TableViews.DvExcelEvents.DvRibbonUpdate.ReloadOptions()

		Return MyRibbon.RibbonExtensibilityObject

	End Function

	Public Function GetCustomUI(ByVal xml As String) As String
		' en-US markup is returned untranslated; every other culture goes through the translation
		' step.
		If MyRibbon.AddInCultureInfo.Name() <> "en-US" Then
			' Translate the ribbon
			Dim idList As IDictionary(Of String, String) = MyRibbon.GetCloneIDList
			' Add translation for cloned tableview ribbons
			idList.Add("GroupView", "GroupData")
			' The cloned TableViews groups and GroupSaveToDB reuse the translations of GroupData.
			idList.Add("GroupDesign", "GroupData")
			'Add translation for activate cloned ribbon
			idList.Add("GroupSaveToDB", "GroupData")
			xml = LocalizationManager.TranslateRibbonXml("RibbonSaveToDB", xml, idList)
			' "\r\n" is a four-character literal here, not a CR LF pair; each such sequence in the
			' translated XML becomes the character reference &#13;.
			Return xml.Replace("\r\n", "&#13;")
		Else
			Return xml
		End If
	End Function

#Region " Startup and Shutdown "

	''' <summary>
	''' MyRibbon is used here, so this relies on CreateRibbonExtensibilityObject having run first.
	''' The first exception skips all later steps, including the hook setup and loading OAuth
	''' providers.
	''' </summary>
	Private Sub ThisAddIn_Startup() Handles Me.Startup

		Try

			'Set the options if addin instance loaded at startup
			'Setting the options here saves time
			Galtario.ExcelEvents.ExcelEvents.LoadWorkbooksAtStartup(MyRibbon.Application)
			DbExcelEvents.DbRibbonUpdate.UpdateRibbon()

			'Set the options if TableViews workbook loaded at startup
			'Setting the options here saves time
			TableViews.DvExcelEvents.DvRibbonUpdate.UpdateRibbon()
			' App startup
			TableViews.DvApp.Startup(MyRibbon.Application)

			'Setup the EXCEL Hooks
			Galtario.ExcelEvents.ExcelHook.SetupHook()

			'Load OAuth Providers
			DbLoader.LoadOAuthProviders()

			'Set UserAgent used by WebRequests
			Galtario.Net.NetHelper.UserAgent = "SaveToDB"

			Debug.AutoFlush = False

		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Exclamation)
		End Try

	End Sub

	Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown

		' If an earlier shutdown call throws, RemoveHook is skipped.
		Try
			' Shutdown
			Galtario.ExcelEvents.ExcelEvents.Shutdown(MyRibbon.Application)
			DbExcelEvents.DbExcelEvents.Shutdown()
			TableViews.DvExcelEvents.DvExcelEvents.Shutdown()
			' Remove the hooks
			Galtario.ExcelEvents.ExcelHook.RemoveHook()
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Exclamation)
		End Try

	End Sub

#End Region

#Region " Save Language Ribbon "

	''' <summary>
	''' Save the Ribbon XML to the language XML files
	''' </summary>
	''' <remarks>
	''' This procedure works only for Ribbon.xml files with languages Right-To-Left aware: rtl="true"
	''' </remarks>
	<Conditional("DEBUG")> _
	Private Sub SaveLanguageRibbon()

		Dim xml As String

		xml = MyRibbon.GetCustomUI("RibbonSaveToDB.xml")
		Dim idList As IDictionary(Of String, String) = MyRibbon.GetCloneIDList
		' Add translation for cloned tableview ribbons
		idList.Add("GroupView", "GroupData")
		idList.Add("GroupDesign", "GroupData")
		'Add translation for activate cloned ribbon
		idList.Add("GroupSaveToDB", "GroupData")
		LocalizationManager.SaveRibbonXmlTranslation( _
			"RibbonSaveToDB", xml, idList)

	End Sub

	<Conditional("DEBUG")> _
	Private Sub SaveLanguage()

		'For testing purposes, SAVE the forms in the Add In
		Dim f As System.Windows.Forms.Form
		For Each f In New System.Windows.Forms.Form() {}
			Try
				LocalizationManager.Save(f)
			Finally
				f.Dispose()
			End Try
		Next
		LocalizationManager.Save()

	End Sub

#End Region

#Region " Test "

	<Conditional("DEBUG")> _
	Private Sub ButtonTest_Click( _
		ByVal sender As System.Object, _
		ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)
		Try

		Catch ex As ExternalException
			MsgBox(ex.Message, MsgBoxStyle.Exclamation)
		Catch ex As ArgumentException
			MsgBox(ex.Message, MsgBoxStyle.Exclamation)
		Catch ex As NullReferenceException
			MsgBox(ex.Message, MsgBoxStyle.Exclamation)
		Catch ex As FormatException
			MsgBox(ex.Message, MsgBoxStyle.Exclamation)
		Catch ex As OverflowException
			MsgBox(ex.Message, MsgBoxStyle.Exclamation)
		Finally
			Application.ScreenUpdating = True
		End Try

	End Sub

	<Conditional("DEBUG")> _
	Public Shared Sub TestSetObject(count As Integer)

		Dim tickStartMacro As Integer
		Dim tickStart As Integer
		Dim tickEnd As Integer
		Dim i As Integer

		' Masking with Integer.MaxValue clears the sign bit, so tick values stay non-negative
		' after TickCount wraps.
		tickStartMacro = Environment.TickCount() And Integer.MaxValue

		For i = 1 To count
		Next i

		tickStart = Environment.TickCount() And Integer.MaxValue

		For i = 1 To count
		Next i

		tickEnd = Environment.TickCount() And Integer.MaxValue

		' / is floating-point division, so a count of zero gives NaN or Infinity instead of
		' raising an error.
		MsgBox(String.Format(Globalization.CultureInfo.InvariantCulture, _
			"Count: {0} 1: {1} 2: {2}", _
			count, _
			((tickStart - tickStartMacro) / count), _
			((tickEnd - tickStart) / count)))

	End Sub

#End Region

End Class


End Namespace
