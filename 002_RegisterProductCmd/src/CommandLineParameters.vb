Class CommandLineParameters
	Inherits CommandLine

	Enum Modes
		''' <summary>
		''' Unknown
		''' </summary>
		Unknown

		''' <summary>
		''' Help
		''' </summary>
		<ParameterCount(2, 2)>
		Help

		''' <summary>
		''' SaveToDB
		''' </summary>
		<ParameterCount(2, 3)>
		SaveToDB

		''' <summary>
		''' ODataDB
		''' </summary>
		<ParameterCount(2, 3)>
		ODataDB

		''' <summary>
		''' RealTimeToDB
		''' </summary>
		<ParameterCount(2, 3)>
		RealTimeToDB

		''' <summary>
		''' RealTimeToExcel
		''' </summary>
		<ParameterCount(2, 3)>
		RealTimeToExcel

		''' <summary>
		''' gsqlcmd
		''' </summary>
		<ParameterCount(2, 3)>
		gsqlcmd

		''' <summary>
		''' gwebcmd
		''' </summary>
		<ParameterCount(2, 3)>
		gwebcmd

		''' <summary>
		''' marketdata
		''' </summary>
		<ParameterCount(2, 3)>
		MarketDataDownloader
	End Enum

	Sub New(args() As String)
		Me.Mode = Modes.Unknown
		ParseCommandLine(args)
	End Sub

	''' <summary>
	''' Gets or sets command mode
	''' </summary>
	Public Property Mode As CommandLineParameters.Modes

	''' <summary>
	''' Gets or sets flag indicating whether to register product to all users
	''' </summary>
	Public Property AllUsers As Boolean

	Public ReadOnly Property RegFileName As String
		Get
			Return Me(2)
		End Get
	End Property
End Class
