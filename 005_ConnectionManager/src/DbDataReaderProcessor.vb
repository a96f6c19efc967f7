''' <summary>
''' Processes a data reader with a context passed by reference.
''' </summary>
Public Delegate Sub DbDataReaderProcessor(Of T)(ByVal dataReader As IDataReader, ByRef context As T)
