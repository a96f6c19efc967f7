Imports System.Data

Namespace Galtario.Data

''' <summary>
''' Delegate to process a record by a given datareader
''' </summary>
''' <typeparam name="T"></typeparam>
''' <param name="dataReader"></param>
''' <param name="context"></param>
''' <remarks></remarks>
Public Delegate Sub DbDataReaderProcessor(Of T)(
                dataReader As IDataReader,
                ByRef context As T
                 )
End Namespace ' Galtario.Data
