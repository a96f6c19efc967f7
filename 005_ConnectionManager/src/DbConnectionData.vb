Imports System.Windows.Forms

''' <summary>
''' <para>The DbConnectionData class is used both to request a new connection string from the ConnectionManager
''' and to be returned from that method.</para>
''' </summary>
''' <remarks>
''' You may choose to display a file system path to the user as a combo box.  The combo box
''' can be bound to DbConnectionFileSystem.FileSystemPaths.  Those paths can be used to set the InitialDirectory
''' property.
''' </remarks>
''' <seealso cref="DbConnectionFileSystem" />
Public Class DbConnectionData
  ''' <summary>
  ''' Created along with the object and never replaced, since Connection is read-only. Callers
  ''' change its properties, not the instance.
  ''' </summary>
  Private _Connection As New DbObjectConnection
  Private _InitialDirectory As String
  Private _KeepDatabasePath As Boolean
  Private _ConnectionTimeout As Integer
  Private _Helper As IConnectionWizardHelper
  Private _SQL As String

  Public Sub New()
    ' Starts at -1 until the caller sets a value. Code that reads the timeout must allow for this
    ' negative default.
    ConnectionTimeout = -1
    ' A default helper is always assigned, so Helper is Nothing only if a caller sets it to
    ' Nothing.
    Helper = New ConnectionWizardHelper
  End Sub

  ''' <summary>
  ''' The DbObject representing the database connection.  Can be changed on input.
  ''' </summary>
  Public ReadOnly Property Connection() As DbObjectConnection
    Get
      Return _Connection
    End Get
  End Property

  ''' <summary>
  ''' <para>The directory that will be displayed when the DbFileFinder is displayed.  If this is
  ''' null or not a valid directory the current document directory will be selected.
  ''' If both InitialDirectory and DbObject.ConnectionFileName are set the connection file name will
  ''' take precedence.</para>
  ''' <para>You may choose to display a file system path to the user as a combo box.  The combo box
  ''' can be bound to DbConnectionFileSystem.FileSystemPaths.</para>
  ''' <para>The InitialDirectory is an input argument.  It will not be set after returning from the ConnectionManager.</para>
  ''' </summary>
  Public Property InitialDirectory() As String
    Get
      Return _InitialDirectory
    End Get
    Set(ByVal value As String)
      _InitialDirectory = value
      ' Every assignment, including Nothing, is also written to Connection.CurrentDirectory.
      ' Setting the connection's directory directly does not change what this getter returns, so
      ' the two can diverge.
      Connection.CurrentDirectory = value
    End Set
  End Property

  ''' <summary>
  ''' Used when original connection was for a file based provider like ACE or for SqlServer
  ''' connection to a mdf database file.  Also, to keep confusion to a minimum, any command
  ''' line arguments to the file will also be kept.  If false, only the DbServer and DbDatabase
  ''' is returned from the ConnectionManager. If true then the Directory and file name is also
  ''' returned.  Of course, this only applies to file based providers such as ACE or DbServer.SqlServer
  ''' in attach mode.  If this is true and the user does not select a path and database name,
  ''' then the returned data will be identical to the input data.
  ''' </summary>
  Public Property KeepDatabasePath() As Boolean
    Get
      Return _KeepDatabasePath
    End Get
    Set(ByVal value As Boolean)
      _KeepDatabasePath = value
    End Set
  End Property

  ''' <summary>
  ''' Connection time initially set to -1.
  ''' </summary>
  Public Property ConnectionTimeout() As Integer
    Get
      Return _ConnectionTimeout
    End Get
    Set(ByVal value As Integer)
      _ConnectionTimeout = value
    End Set
  End Property

  ''' <summary>
  ''' Returns a default implementation of IConnectionWizardHelper.
  ''' </summary>
  Public Property Helper() As IConnectionWizardHelper
    Get
      Return _Helper
    End Get
    Set(ByVal value As IConnectionWizardHelper)
      _Helper = value
    End Set
  End Property

  ''' <summary>
  ''' The current SQL SELECT command.
  ''' </summary>
  Public Property SQL() As String
    Get
      Return _SQL
    End Get
    Set(ByVal value As String)
      _SQL = value
    End Set
  End Property

  ''' <summary>
  ''' Optional used for displaying confirmation message.
  ''' </summary>
  Friend Property ScriptExecuteConfirmMessage() As String

  ''' <summary>
  ''' Indicates if the script was executed and (probably) changed the database.
  ''' Used by the server table editor so refresh can be done on exit.
  ''' </summary>
  Friend Property ScriptExecuted() As Boolean

End Class
