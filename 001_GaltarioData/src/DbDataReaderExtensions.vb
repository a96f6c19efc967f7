Imports System.Runtime.CompilerServices

Namespace Galtario.Data
''' <summary>
''' Readers for configuration queries: DBNull becomes Nothing, and values are turned into strings.
''' </summary>
Module DbDataReaderExtensions

    ''' <summary>
    ''' Gets the value from the reader and convert it as string.
    ''' </summary>
    ''' <param name="reader">The reader.</param>
    ''' <param name="ordinal">The ordinal.</param>
    ''' <returns></returns>
    <Extension()> _
    Friend Function GetConfigString(ByVal reader As System.Data.Common.DbDataReader, ByVal ordinal As Integer) As String
        ' DBNull returns Nothing, not an empty string.
        If (reader.IsDBNull(ordinal)) Then Return Nothing
        ' VB Trim removes spaces only, for example "  dbo " becomes "dbo".
        Return Trim(reader.GetValue(ordinal).ToString)
    End Function

    ''' <summary>
    ''' Gets the value from the reader. Don't trim the string.
    ''' </summary>
    ''' <param name="reader">The reader.</param>
    ''' <param name="ordinal">The ordinal.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()> _
    Friend Function GetConfigStringAsIs(ByVal reader As System.Data.Common.DbDataReader, ByVal ordinal As Integer) As String
        ' Same null rule as GetConfigString, but spaces are kept.
        If (reader.IsDBNull(ordinal)) Then Return Nothing
        Return reader.GetValue(ordinal).ToString
    End Function

End Module
End Namespace
