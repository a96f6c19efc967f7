' Stand-in for Windows' reg.exe, which Mono lacks: "reg import <file.reg>" and "reg export <key> <file.reg> [/y]" on the
' registry the running runtime provides (Mono's file-backed one), in regedit's version 5 format.
Imports System.IO
Imports System.Text
Imports Microsoft.Win32

Module Reg
    Function Main(args() As String) As Integer
        Try
            If args.Length >= 2 AndAlso args(0).Equals("import", StringComparison.OrdinalIgnoreCase) Then
                Import(args(1))
            ElseIf args.Length >= 3 AndAlso args(0).Equals("export", StringComparison.OrdinalIgnoreCase) Then
                ' Here an existing file without /y fails, whereas reg.exe asks whether to
                ' overwrite it.
                If File.Exists(args(2)) AndAlso Not args.Any(Function(a) a.Equals("/y", StringComparison.OrdinalIgnoreCase)) Then Throw New IOException("File exists: " & args(2))
                Dim text As New StringBuilder("Windows Registry Editor Version 5.00" & vbCrLf)
                Export(args(1), text)
                File.WriteAllText(args(2), text.ToString(), Encoding.Unicode)
            Else
                Console.Error.WriteLine("ERROR: Invalid syntax. Usage: reg import <file> | reg export <key> <file> [/y]")
                Return 1
            End If
            Console.WriteLine("The operation completed successfully.")
            Return 0
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is FormatException
            Console.Error.WriteLine("ERROR: " & ex.Message)
            Return 1
        End Try
    End Function

    Private Sub Import(fileName As String)
        Dim key As String = Nothing
        Dim lines As New List(Of String)
        For Each line As String In File.ReadAllLines(fileName)
            If lines.Count > 0 AndAlso lines(lines.Count - 1).EndsWith("\") Then
                lines(lines.Count - 1) = lines(lines.Count - 1).TrimEnd("\"c) & line.Trim()
            Else
                lines.Add(line.Trim())
            End If
        Next
        ' The header line is not checked here, while reg.exe refuses a file without a regedit
        ' header.
        For Each line As String In lines
            If line.StartsWith("[-") Then
                key = Nothing
                Dim parts = line.Substring(2, line.Length - 3).Split({"\"c}, 2)
                RootKey(parts(0)).DeleteSubKeyTree(parts(1), False)
            ElseIf line.StartsWith("[") Then
                key = line.Substring(1, line.Length - 2)
            ElseIf key IsNot Nothing AndAlso (line.StartsWith("""") OrElse line.StartsWith("@=")) Then
                Dim name As String = ""
                Dim i As Integer = 1
                If line.StartsWith("""") Then
                    Dim sb As New StringBuilder()
                    While line(i) <> """"c
                        If line(i) = "\"c Then i += 1
                        sb.Append(line(i))
                        i += 1
                    End While
                    name = sb.ToString()
                    i += 1
                End If
                Dim data As String = line.Substring(i + 1)
                If data = "-" Then
                    Dim parts = key.Split({"\"c}, 2)
                    Using k As RegistryKey = RootKey(parts(0)).OpenSubKey(parts(1), True)
                        If k IsNot Nothing Then k.DeleteValue(name, False)
                    End Using
                ElseIf data.StartsWith("""") Then
                    Registry.SetValue(key, name, data.Substring(1, data.Length - 2).Replace("\""", """").Replace("\\", "\"), RegistryValueKind.String)
                ElseIf data.StartsWith("dword:") Then
                    Registry.SetValue(key, name, Convert.ToInt32(data.Substring(6), 16), RegistryValueKind.DWord)
                ElseIf data.StartsWith("hex(b):") Then
                    Registry.SetValue(key, name, BitConverter.ToInt64(HexBytes(data.Substring(7)), 0), RegistryValueKind.QWord)
                ElseIf data.StartsWith("hex:") Then
                    Registry.SetValue(key, name, HexBytes(data.Substring(4)), RegistryValueKind.Binary)
                Else
                    ' Here hex(2), hex(7) and other typed hex values fail, while reg.exe imports
                    ' expandable and multi-string values.
                    Throw New FormatException("Unsupported value: " & line)
                End If
            End If
        Next
    End Sub

    Private Sub Export(keyName As String, text As StringBuilder)
        Dim parts = keyName.Split({"\"c}, 2)
        Using k As RegistryKey = RootKey(parts(0)).OpenSubKey(parts(1))
            If k Is Nothing Then Throw New ArgumentException("The system was unable to find the specified registry key or value.")
            text.AppendLine().AppendLine("[" & keyName & "]")
            For Each name As String In k.GetValueNames()
                Dim value As Object = k.GetValue(name)
                Dim data As String
                Select Case k.GetValueKind(name)
                    Case RegistryValueKind.DWord : data = "dword:" & CInt(value).ToString("x8")
                    Case RegistryValueKind.QWord : data = "hex(b):" & BitConverter.ToString(BitConverter.GetBytes(CLng(value))).Replace("-", ",").ToLowerInvariant()
                    Case RegistryValueKind.Binary : data = "hex:" & BitConverter.ToString(CType(value, Byte())).Replace("-", ",").ToLowerInvariant()
                    ' ExpandString values are written as plain quoted strings, where reg.exe
                    ' exports them as hex(2): bytes.
                    Case Else : data = """" & CStr(value).Replace("\", "\\").Replace("""", "\""") & """"
                End Select
                text.AppendLine(If(name = "", "@", """" & name.Replace("\", "\\").Replace("""", "\""") & """") & "=" & data)
            Next
            For Each subKey As String In k.GetSubKeyNames()
                Export(keyName & "\" & subKey, text)
            Next
        End Using
    End Sub

    Private Function HexBytes(data As String) As Byte()
        Return data.Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(h) Convert.ToByte(h.Trim(), 16)).ToArray()
    End Function

    Private Function RootKey(name As String) As RegistryKey
        Select Case name.ToUpperInvariant()
            Case "HKEY_CURRENT_USER", "HKCU" : Return Registry.CurrentUser
            Case "HKEY_LOCAL_MACHINE", "HKLM" : Return Registry.LocalMachine
            Case "HKEY_CLASSES_ROOT", "HKCR" : Return Registry.ClassesRoot
            Case "HKEY_USERS", "HKU" : Return Registry.Users
            Case Else : Throw New ArgumentException("Invalid key name: " & name)
        End Select
    End Function
End Module
