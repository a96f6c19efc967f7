Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports Galtario.Data

''' <summary>
''' It contains static methods to load framework configuration from Framework Installer or an embedded database.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class ManageFramework
    Private Sub New()
    End Sub

#Region "Get Local File"
    ''' <summary>
    ''' Returns the name of a file in the same folder of the current assembly.
    ''' </summary>
    ''' <param name="server">Database server.</param>
    ''' <param name="fileName">Name of the file.</param>
    ''' <returns>The name of the file in the same folder of the current assembly.</returns>
    ''' <remarks>The method returns null if the file does not exist.</remarks>
    Friend Shared Function GetFrameworkFileName(server As DbServer, fileName As String) As String
        ' CodeBase is a URI, so it goes through Uri.LocalPath to get a plain file-system path to
        ' the assembly's folder.
        Dim assemblyFile As New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
        ' Scripts and lists are looked up per server type under Resources. For example, a server
        ' type SqlServer and "framework-objects.txt" resolve to <assembly
        ' folder>\Resources\SqlServer\framework-objects.txt.
        Dim sqlPath As String = Path.GetDirectoryName(assemblyFile.LocalPath) & "\Resources\" & server.ServerType.ToString() & "\" & fileName
        ' A missing file yields Nothing rather than an exception, and every caller treats Nothing
        ' as "no script or list for this server".
        Return If(File.Exists(sqlPath), sqlPath, Nothing)
    End Function
#End Region

#Region "Database Objects"
    ''' <summary>
    ''' Returns a string containing the SQL script to create the SaveToDB framework.
    ''' </summary>
    ''' <param name="server">Database server.</param>
    ''' <param name="languageCode">Language of the script.</param>
    ''' <returns>The SQL to create the framework.</returns>
    ''' <remarks></remarks>
    Friend Shared Function LoadFrameworkInstallSQL(server As DbServer, languageCode As String) As String
        ' With languageCode "en" this looks for "framework-5-install-en.sql". There is no fallback
        ' to another language when that file is missing.
        Dim sqlPath As String = GetFrameworkFileName(server, String.Format(CultureInfo.InvariantCulture, "framework-5-install-{0}.sql", languageCode))
        ' The whole script is returned as one string, or Nothing when the file for this server and
        ' language does not exist.
        Return If(String.IsNullOrEmpty(sqlPath), Nothing, File.ReadAllText(sqlPath))
    End Function
    ''' <summary>
    ''' Returns a string containing the SQL script to create the SaveToDB 4.x framework.
    ''' </summary>
    ''' <param name="server">Database server.</param>
    ''' <param name="languageCode">Language of the script.</param>
    ''' <returns>The SQL to create the framework.</returns>
    ''' <remarks></remarks>
    Friend Shared Function LoadFramework4InstallSQL(server As DbServer, languageCode As String) As String
        ' Same lookup as the current install script, but for
        ' "framework-4-install-{languageCode}.sql".
        Dim scriptName As String = String.Format(CultureInfo.InvariantCulture, "framework-4-install-{0}.sql", languageCode)
        Dim sqlPath As String = GetFrameworkFileName(server, scriptName)
        Return If(String.IsNullOrEmpty(sqlPath), Nothing, File.ReadAllText(sqlPath))
    End Function
    ''' <summary>
    ''' Returns a string containing the SQL script to remove the SaveToDB framework.
    ''' </summary>
    ''' <param name="server">Database server.</param>
    ''' <param name="languageCode">Language of the script.</param>
    ''' <returns>The SQL to remove the framework.</returns>
    ''' <remarks></remarks>
    Friend Shared Function LoadFrameworkRemoveSQL(server As DbServer, languageCode As String) As String
        ' The remove script follows the same naming pattern,
        ' "framework-remove-{languageCode}.sql", with no version number.
        Dim scriptName As String = String.Format(CultureInfo.InvariantCulture, "framework-remove-{0}.sql", languageCode)
        Dim sqlPath As String = GetFrameworkFileName(server, scriptName)
        Return If(String.IsNullOrEmpty(sqlPath), Nothing, File.ReadAllText(sqlPath))
    End Function
#End Region

#Region "File predefined lists"
    ''' <summary>
    ''' It returns the name path of a file containing a list of default database objects available for a given server.
    ''' </summary>
    ''' <param name="server">Server.</param>
    ''' <returns>The predefined list of objects.</returns>
    ''' <remarks></remarks>
    Private Shared Function GetFrameworkObjectsFileName(server As DbServer) As String
        Return GetFrameworkFileName(server, "framework-objects.txt")
    End Function
    ''' <summary>
    ''' It returns the name path of a file containing a list of suggested workbook sheets for a given server.
    ''' </summary>
    ''' <param name="server">Server.</param>
    ''' <returns>The suggested workbook configuration.</returns>
    ''' <remarks></remarks>
    Private Shared Function GetWorkbookSheetsFileName(server As DbServer) As String
        Return GetFrameworkFileName(server, "framework-workbook.txt")
    End Function

    ''' <summary>
    ''' Appends one entry per usable line of the objects file. Nothing is added when the file is
    ''' missing, and existing items in the list are kept.
    ''' </summary>
    Friend Shared Sub LoadFrameworkObjectsFromFile(server As DbServer, list As IList(Of DbSheetConfig))
        Dim fileName As String = GetFrameworkObjectsFileName(server)
        If Not String.IsNullOrEmpty(fileName) Then
            For Each line As String In IO.File.ReadAllLines(fileName)
                line = line.Trim()
                ' A line must hold a type and an object separated by a space. Blank lines and
                ' lines without a space are skipped silently.
                If Not String.IsNullOrEmpty(line) AndAlso line.IndexOf(" "c) >= 0 Then
                    Dim sheet As New DbSheetConfig()
                    ' Everything after the first space, with leading blanks removed, is the
                    ' object. The QueryObject setter splits it into schema and name.
                    sheet.QueryObject = line.Substring(line.IndexOf(" "c)).TrimStart()
                    ' The text before the first space becomes the query type. For example, "TABLE
                    ' dbo.Sales" gives type "TABLE" and object "dbo.Sales".
                    sheet.QueryType = line.Substring(0, line.IndexOf(" "c))
                    list.Add(sheet)
                End If
            Next
        End If
    End Sub
    Friend Shared Sub LoadWorkbookSheetsFromFile(server As DbServer, list As IList(Of DbSheetConfig))
        Dim fileName As String = GetWorkbookSheetsFileName(server)
        If Not String.IsNullOrEmpty(fileName) Then
            For Each line As String In IO.File.ReadAllLines(fileName)
                ' Splitting on both '=' and ',' means a line like "Sales=dbo.Sales,list,False"
                ' gives four fields. An object or list value containing either character shifts
                ' the fields that follow it.
                Dim params() As String = line.Split("="c, ","c)
                ' Lines with fewer than four fields are ignored. Fields beyond the fourth are
                ' dropped.
                If params.Length >= 4 Then
                    Dim sheet As New DbSheetConfig() With {
                        .SheetName = params(0),
                        .QueryObject = params(1),
                        .QueryList = params(2),
                        .QueryLocked = String.Equals(params(3), "False")
                    }
                    ' Workbook entries always start as "TABLE". UpdateObjectInfoFromDatabase can
                    ' replace this with the actual object type.
                    sheet.QueryType = "TABLE"
                    list.Add(sheet)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Marks each sheet whose object exists in the database and copies the database's object type
    ''' into QueryType.
    ''' </summary>
    Friend Shared Sub UpdateObjectInfoFromDatabase(connection As DbObjectConnection, sheetList As IList(Of DbSheetConfig))
        Dim objectList As New List(Of DbObjectInfo)
        Cursor.Current = Cursors.WaitCursor
        Try
            If Not DbLoader.LoadObjects(connection, "(Default)", objectList, "") Then
                ' The cursor is reset before the message box so the dialog does not appear under a
                ' wait cursor. Loading then carries on with an empty object list, so no sheet gets
                ' marked Found.
                Cursor.Current = Cursors.Default
                DbLoader.ShowLastMessage("SaveToDB Framework Installer")
            End If
        Finally
            ' Runs on success, on failure and on an exception from the loader, so the wait cursor
            ' never stays on.
            Cursor.Current = Cursors.Default
        End Try
        ' Keys are case-insensitive, so "dbo.Sales" in a file matches "DBO.SALES" from the
        ' database. When several sheets share an object, only the last one added is stored.
        Dim sheetsByObject As New Dictionary(Of String, DbSheetConfig)(StringComparer.OrdinalIgnoreCase)
        For Each sheet In sheetList
            If Not String.IsNullOrEmpty(sheet.QueryObject) Then
                sheetsByObject(sheet.QueryObject) = sheet
            End If
        Next
        For Each obj In objectList
            ' The key must be built exactly as the QueryObject getter builds it, or no database
            ' object will ever match.
            Dim key As String = DbSheetConfig.FormatQueryObject(obj.ObjectSchema, obj.ObjectName)
            If sheetsByObject.ContainsKey(key) Then
                With sheetsByObject(key)
                    .QueryType = obj.ObjectType.TypeName
                    ' Found is only ever set to True here. A sheet that was already Found stays
                    ' Found even if its object is no longer listed.
                    .Found = True
                End With
            End If
        Next
        ' Sheets that were not stored in the dictionary because of a duplicate object copy the
        ' result from the stored entry. Sheets with no object were not stored and stay not Found.
        For Each sheet In sheetList
            If Not sheet.Found AndAlso Not String.IsNullOrEmpty(sheet.QueryObject) Then
                With sheetsByObject(sheet.QueryObject)
                    sheet.QueryType = .QueryType
                    sheet.Found = .Found
                End With
            End If
        Next
    End Sub
#End Region

End Class

''' <summary>
''' Represents a default implementation of IDbObjectFactory used by default for DbObjectConnection and DbObjectAccessor.
''' </summary>
''' <remarks></remarks>
Friend Class DbObjectFactoryDefault
    Implements IDbObjectFactory

    ''' <summary>
    ''' A single instance is created when the type is first used and is shared by every caller.
    ''' </summary>
    Private Shared _ObjectFactory As New DbObjectFactoryDefault

    ''' <summary>
    ''' Returns the default object factory.
    ''' </summary>
    ''' <value>An IDbObjectFactory that provides a default implementation of db object classes.</value>
    ''' <returns>An IDbObjectFactory instance.</returns>
    ''' <remarks>DbObjectFactoryDefault is a Singleton class.</remarks>
    Friend Shared ReadOnly Property GetObjectFactory() As IDbObjectFactory
        Get
            Return _ObjectFactory
        End Get
    End Property

    ''' <summary>
    ''' Creates a DbQueryListInfo instance.
    ''' </summary>
    ''' <returns>The DbQueryListInfo created.</returns>
    ''' <remarks></remarks>
    Public Function CreateQueryListInfo() As IDbQueryListInfo Implements IDbObjectFactory.CreateQueryListInfo
        Return New DbQueryListInfo()
    End Function
    ''' <summary>
    ''' Creates a DbObjectInfo instance.
    ''' </summary>
    ''' <returns>The DbObjectInfo created.</returns>
    ''' <remarks></remarks>
    Public Function CreateObjectInfo() As IDbObjectInfo Implements IDbObjectFactory.CreateObjectInfo
        Return New DbObjectInfo()
    End Function
    ''' <summary>
    ''' Creates a DbFieldInfo instance.
    ''' </summary>
    ''' <returns>The DbFieldInfo created.</returns>
    ''' <remarks></remarks>
    Public Function CreateFieldInfo() As IDbFieldInfo Implements IDbObjectFactory.CreateFieldInfo
        Return New DbFieldInfo()
    End Function
    ''' <summary>
    ''' Creates a DbParameterInfo instance.
    ''' </summary>
    ''' <returns>The DbParameterInfo created.</returns>
    ''' <remarks></remarks>
    Public Function CreateParameterInfo() As IDbParameterInfo Implements IDbObjectFactory.CreateParameterInfo
        Return New DbParameterInfo()
    End Function
    ''' <summary>
    ''' Handler info is not supported by this factory.
    ''' </summary>
    ''' <returns>Nothing.</returns>
    ''' <remarks></remarks>
    Public Function CreateHandlerInfo() As IDbHandlerInfo Implements IDbObjectFactory.CreateHandlerInfo
        ' Callers of this factory must handle a Nothing result for handler info.
        Return Nothing
    End Function
End Class
