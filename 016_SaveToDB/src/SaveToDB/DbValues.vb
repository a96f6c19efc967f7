Imports Microsoft.Office.Interop

Namespace SaveToDB
''' <summary>
''' The value lists and default values of parameters and fields: read once from the workbook
''' (DbSaver.LoadValues), kept in memory and written back by Save, when the workbook is saved.
''' A new default value goes to the top of the list, which keeps at most ParameterHistoryLimit
''' values.
''' </summary>
Friend NotInheritable Class DbValues
    ''' <summary>
    ''' Private constructor: the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' One cached entry per key: the object's connection info, the field, its current default value
    ''' and its value list (display string paired with value). Changed is set by every edit and
    ''' cleared only after the list is written.
    ''' </summary>
    Private Class ValueList
        Friend ConnectionInfo As DbConnectedObjectInfo
        Friend Field As DbFieldBaseInfo
        Friend DefaultValue As Object
        Friend ReadOnly Values As New List(Of KeyValuePair(Of String, Object))
        Friend Changed As Boolean
    End Class

    ''' <summary>
    ''' Shared by all workbooks. Entries are removed only by ClearValues, so a list is read from the
    ''' workbook once and later reads and edits work on the copy in memory.
    ''' </summary>
    Private Shared ReadOnly Lists As New Dictionary(Of String, ValueList)

    ''' <summary>
    ''' Joins the workbook name, object save key, field name and value query context with NUL
    ''' characters. The NUL separators keep the parts apart, and the workbook name comes first so
    ''' that Save(wb) can select by prefix. A workbook that is saved under a new name maps to new
    ''' keys.
    ''' </summary>
    Private Shared Function Key(ByVal ci As DbConnectedObjectInfo, ByVal field As DbFieldBaseInfo) As String
        Return ci.Workbook.Name & vbNullChar & ci.ObjectSaveKey & vbNullChar & field.Name & vbNullChar & field.ValueQueryContext
    End Function

    Private Shared Function GetList(ByVal ci As DbConnectedObjectInfo, ByVal field As DbFieldBaseInfo) As ValueList
        Dim list As ValueList = Nothing
        ' Only the first request for a key reads the workbook, through DbSaver.LoadValues, which
        ' is given the new entry's DefaultValue and Values to fill.
        If Not Lists.TryGetValue(Key(ci, field), list) Then
            list = New ValueList() With {.ConnectionInfo = ci, .Field = field}
            DbSaver.LoadValues(ci, field, list.DefaultValue, list.Values)
            ' A column whose values were never loaded holds the single empty entry that FormParameters
            ' takes for "not loaded yet".
            If list.Values.Count = 0 AndAlso field.IsField Then list.Values.Add(New KeyValuePair(Of String, Object)(String.Empty, Nothing))
            Lists.Add(Key(ci, field), list)
        End If
        Return list
    End Function

    Private Shared Sub Changed(ByVal list As ValueList)
        ' With AutoSaveValues the list is written at once; otherwise it stays marked until one of
        ' the Save methods runs.
        list.Changed = True
        If list.ConnectionInfo.AutoSaveValues Then SaveList(list)
    End Sub

    Private Shared Sub SaveList(ByVal list As ValueList)
        ' Lists without changes are skipped, so repeated Save calls write only what changed since
        ' the last write.
        If Not list.Changed Then Return
        DbSaver.SaveValues(list.ConnectionInfo, list.Field, list.DefaultValue, list.Values)
        list.Changed = False
    End Sub

    Friend Shared Function HasValues(ByVal ci As DbConnectedObjectInfo, ByVal field As DbFieldBaseInfo) As Boolean
        ' A cached list counts only entries with a non-empty display string, so the single empty
        ' entry added by GetList reads as "no values". For an uncached key the workbook is asked
        ' directly, and nothing is loaded into the cache.
        If Lists.ContainsKey(Key(ci, field)) Then Return Lists(Key(ci, field)).Values.Any(Function(v) v.Key <> String.Empty)
        Return DbSaver.HasValues(ci, field)
    End Function

    Friend Shared Function LoadValues(ByVal ci As DbConnectedObjectInfo, ByVal field As DbFieldBaseInfo) As IList(Of KeyValuePair(Of String, Object))
        Return GetList(ci, field).Values
    End Function

    ''' <summary>
    ''' Replaces the whole list. The entries are copied one by one, so later changes to the caller's
    ''' list do not reach the cache.
    ''' </summary>
    Friend Shared Sub SaveValues(ByVal ci As DbConnectedObjectInfo, ByVal field As DbFieldBaseInfo, ByVal values As IList(Of KeyValuePair(Of String, Object)))
        Dim list As ValueList = GetList(ci, field)
        list.Values.Clear()
        list.Values.AddRange(values)
        Changed(list)
    End Sub

    Friend Shared Function LoadDefaultValue(ByVal ci As DbConnectedObjectInfo, ByVal field As DbFieldBaseInfo) As Object
        Return GetList(ci, field).DefaultValue
    End Function

    ''' <summary>
    ''' A Nothing value only clears the default. Otherwise, for fields without value names and with
    ''' a positive limit, the value moves to the top and the list is trimmed. For example, with
    ''' limit 3 and [b, c, d], saving c gives [c, b, d]. Saving e gives [e, b, c, d], which is
    ''' trimmed to [e, b, c].
    ''' </summary>
    Friend Shared Sub SaveDefaultValue(ByVal ci As DbConnectedObjectInfo, ByVal field As DbFieldBaseInfo, ByVal value As Object)
        Dim list As ValueList = GetList(ci, field)
        list.DefaultValue = value
        If value IsNot Nothing AndAlso Not field.HasValueNames AndAlso DbFieldBaseInfo.ParameterHistoryLimit > 0 Then
            ' An existing entry with an equal value is removed first, so the value appears only
            ' once.
            Dim n As Integer = DbFieldBaseInfo.FindValueValue(list.Values, value)
            If n >= 0 Then list.Values.RemoveAt(n)
            list.Values.Insert(0, New KeyValuePair(Of String, Object)(field.ExcelValueToRibbonString(value), value))
            While list.Values.Count > DbFieldBaseInfo.ParameterHistoryLimit
                list.Values.RemoveAt(list.Values.Count - 1)
            End While
        End If
        Changed(list)
    End Sub

    Friend Shared Sub RemoveValue(ByVal ci As DbConnectedObjectInfo, ByVal field As DbFieldBaseInfo, ByVal value As Object)
        Dim list As ValueList = GetList(ci, field)
        Dim n As Integer = DbFieldBaseInfo.FindValueValue(list.Values, value)
        ' If the value is not in the list, nothing changes and nothing is marked or written.
        If n < 0 Then Return
        list.Values.RemoveAt(n)
        Changed(list)
    End Sub

    ''' <summary>
    ''' Drops the cached list and the stored values directly, without going through Changed. The
    ''' next read loads from the workbook again.
    ''' </summary>
    Friend Shared Sub ClearValues(ByVal ci As DbConnectedObjectInfo, ByVal field As DbFieldBaseInfo)
        Lists.Remove(Key(ci, field))
        DbSaver.ClearValues(ci, field)
    End Sub

    ''' <summary>
    ''' Writes the changed lists of the object.
    ''' </summary>
    Friend Shared Sub Save(ByVal ci As DbConnectedObjectInfo)
        ' Matches the connection info by reference, so only lists cached through this same object
        ' are written.
        For Each list As ValueList In Lists.Values.Where(Function(l) l.ConnectionInfo Is ci).ToArray()
            SaveList(list)
        Next
    End Sub

    ''' <summary>
    ''' Writes the changed lists of the workbook.
    ''' </summary>
    Friend Shared Sub Save(ByVal wb As Excel.Workbook)
        ' The prefix includes the NUL separator, so the lists of "Book1" match but those of
        ' "Book10" do not.
        For Each p In Lists.Where(Function(l) l.Key.StartsWith(wb.Name & vbNullChar, StringComparison.Ordinal)).ToArray()
            SaveList(p.Value)
        Next
    End Sub

End Class
End Namespace
