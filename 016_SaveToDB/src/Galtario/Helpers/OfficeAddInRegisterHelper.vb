' Registers and removes an Excel add-in manifest in the machine registry, so Excel finds the
' add-in for every user. The public Register and Remove entry points choose registry views by OS
' bitness and walk a fixed list of Office roots. They call per-view helpers that open HKLM, write
' or delete keys, and close whatever they opened in Finally. Under some roots the add-in goes into
' User Settings Create or Delete subkeys, with a Count value bumped on each change. Under the last
' root it goes straight into the machine Addins key. The .reg text builders produce the same
' values as text without touching the registry.
Imports Microsoft.Win32
Imports System.Text
Imports System.IO
Imports System.Windows.Forms

Namespace Galtario.Helpers
Public NotInheritable Class OfficeAddInRegisterHelper

    Private Sub New()
    End Sub

    Public Shared Function GetAddInManifest() As String
        Dim assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim extension = System.IO.Path.GetExtension(assembly.Location)
        Return assembly.CodeBase.Substring(0, assembly.CodeBase.Length - extension.Length) + ".vsto|vstolocal"
    End Function

    ''' <summary>
    ''' Bumps Count on the given key. A missing value gives 1 and 5 gives 6, while Integer.MaxValue
    ''' goes back to 1 instead of overflowing in CInt(...) + 1. The stored value must convert to
    ''' Integer or CInt throws.
    ''' </summary>
    Private Shared Sub IncrementCounter(addInKey As RegistryKey)
        Dim counter = 1
        Dim icounter = addInKey.GetValue("Count")
        If icounter IsNot Nothing Then
            If CInt(icounter) <> Integer.MaxValue Then
                counter = CInt(icounter) + 1
            End If
        End If
        addInKey.SetValue("Count", counter)
    End Sub
    ''' <summary>
    ''' Reads Path from root\Excel\InstallRoot in HKLM, trying the 64-bit view first on a 64-bit OS.
    ''' It takes the first non-empty value and then requires excel.exe to exist in that folder.
    ''' </summary>
    Public Shared Function IsExcelInstalled(root As String) As Boolean
        Dim officePath As String = Nothing
        Dim views = If(Environment.Is64BitOperatingSystem,
            New RegistryView() {
                RegistryView.Registry64,
                RegistryView.Registry32
            },
            New RegistryView() {
                RegistryView.Registry32
            })

        For Each view In views
            Dim baseKey As RegistryKey = Nothing
            Dim addInKey As RegistryKey = Nothing
            ' Continue For and Exit For still run Finally, so both keys are closed for every view
            ' tried.
            Try
                baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view)
                addInKey = baseKey.OpenSubKey(root + "\Excel\InstallRoot")
                If addInKey Is Nothing Then
                    Continue For
                End If
                officePath = CStr(addInKey.GetValue("Path"))
                If String.IsNullOrEmpty(officePath) Then Continue For
                Exit For
            Catch ex As Exception
                Throw
            Finally
                If addInKey IsNot Nothing Then addInKey.Close()
                If baseKey IsNot Nothing Then baseKey.Close()
            End Try
        Next
        If String.IsNullOrEmpty(officePath) Then
            Return False
        End If
        officePath = Path.Combine(officePath, "excel.exe")
        Return File.Exists(officePath)
    End Function

    ''' <summary>
    ''' Builds REGEDIT4 .reg text for the machine-wide Addins key with the same four values that
    ''' RegisterLocalMachineAddIn writes, with LoadBehavior 3 as a DWORD. The arguments are inserted
    ''' exactly as given.
    ''' </summary>
    Friend Shared Function GetMachineRegFileText(addinName As String, description As String, manifest As String) As String
        Dim sb = New StringBuilder()
        sb.AppendLine("REGEDIT4")
        sb.AppendLine()
        sb.Append("[HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\Excel\Addins\")
        sb.Append(addinName)
        sb.AppendLine("]")
        sb.Append("""Manifest""=""")
        sb.Append(manifest)
        sb.AppendLine("""")
        sb.Append("""Description""=""")
        sb.Append(description)
        sb.AppendLine("""")
        sb.AppendLine("""LoadBehavior""=dword:00000003")
        sb.Append("""FriendlyName""=""")
        sb.Append(addinName)
        sb.AppendLine("""")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Same text as GetMachineRegFileText, except that the key sits under HKEY_CURRENT_USER.
    ''' </summary>
    Friend Shared Function GetUserRegFileText(addinName As String, description As String, manifest As String) As String
        Dim sb = New StringBuilder()
        sb.AppendLine("REGEDIT4")
        sb.AppendLine()
        sb.Append("[HKEY_CURRENT_USER\Software\Microsoft\Office\Excel\Addins\")
        sb.Append(addinName)
        sb.AppendLine("]")
        sb.Append("""Manifest""=""")
        sb.Append(manifest)
        sb.AppendLine("""")
        sb.Append("""Description""=""")
        sb.Append(description)
        sb.AppendLine("""")
        sb.AppendLine("""LoadBehavior""=dword:00000003")
        sb.Append("""FriendlyName""=""")
        sb.Append(addinName)
        sb.AppendLine("""")
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Writes four values under SOFTWARE\Microsoft\Office\Excel\Addins in one HKLM view. If that
    ''' parent key is absent, the call returns without creating it. Only the add-in's own subkey is
    ''' created when missing, and existing values are overwritten.
    ''' </summary>
    Friend Shared Sub RegisterLocalMachineAddIn(addinName As String, description As String, manifest As String, view As Microsoft.Win32.RegistryView)
        Dim baseKey As RegistryKey = Nothing
        Dim officeKey As RegistryKey = Nothing
        Dim addInKey As RegistryKey = Nothing
        Try
            baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view)
            officeKey = baseKey.OpenSubKey("SOFTWARE\Microsoft\Office\Excel\Addins", True)
            If officeKey Is Nothing Then Return
            addInKey = officeKey.OpenSubKey(addinName, True)
            If addInKey Is Nothing Then
                addInKey = officeKey.CreateSubKey(addinName)
            End If
            addInKey.SetValue("FriendlyName", addinName, RegistryValueKind.String)
            addInKey.SetValue("Description", description, RegistryValueKind.String)
            addInKey.SetValue("Manifest", manifest, RegistryValueKind.String)
            addInKey.SetValue("LoadBehavior", 3, RegistryValueKind.DWord)
        
        Catch ex As Exception
            Throw
        Finally
            If addInKey IsNot Nothing Then addInKey.Close()
            If officeKey IsNot Nothing Then officeKey.Close()
            If baseKey IsNot Nothing Then baseKey.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes the add-in's subtree from the machine Addins key in one view. The False argument
    ''' makes a missing add-in key not an error, and a missing Addins key makes the call return.
    ''' </summary>
    Private Shared Sub RemoveLocalMachineAddIn(addinName As String, view As RegistryView)
        Dim baseKey As RegistryKey = Nothing
        Dim officeKey As RegistryKey = Nothing
        Try
            baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view)
            officeKey = baseKey.OpenSubKey("SOFTWARE\Microsoft\Office\Excel\Addins", True)
            If officeKey Is Nothing Then Return
            officeKey.DeleteSubKeyTree(addinName, False)
        Catch ex As Exception
            Throw
        Finally
            If officeKey IsNot Nothing Then officeKey.Close()
            If baseKey IsNot Nothing Then baseKey.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Writes the values into root\User
    ''' Settings\&lt;addinName&gt;\Create\Software\Microsoft\Office\Excel\Addins\&lt;addinName&gt;,
    ''' then increments Count on the add-in key. It returns without changes when User Settings is
    ''' missing.
    ''' </summary>
    Friend Shared Sub RegisterAllUsersAddIn(addinName As String, description As String, manifest As String, view As Microsoft.Win32.RegistryView, root As String)
        Dim baseKey As RegistryKey = Nothing
        Dim profileKey As RegistryKey = Nothing
        Dim addInKey As RegistryKey = Nothing
        Dim subAddInKey As RegistryKey = Nothing
        Dim addinkeyName = "Create\Software\Microsoft\Office\Excel\Addins\" + addinName
        Try
            baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view)
            profileKey = baseKey.OpenSubKey(root + "\User Settings", True)
            If profileKey Is Nothing Then Return
            addInKey = profileKey.OpenSubKey(addinName, True)
            If addInKey Is Nothing Then
                addInKey = profileKey.CreateSubKey(addinName)
            Else
                ' Clears a Delete tree left by RemoveAllUsersAddIn, so Create and Delete entries
                ' do not coexist. The ArgumentException raised when no Delete subkey exists is
                ' ignored.
                Try
                    addInKey.DeleteSubKeyTree("Delete")
                Catch ae As ArgumentException
                End Try
            End If

            subAddInKey = addInKey.OpenSubKey(addinkeyName, True)
            If subAddInKey Is Nothing Then
                subAddInKey = addInKey.CreateSubKey(addinkeyName)
            End If
            subAddInKey.SetValue("FriendlyName", addinName, RegistryValueKind.String)
            subAddInKey.SetValue("Description", description, RegistryValueKind.String)
            subAddInKey.SetValue("Manifest", manifest, RegistryValueKind.String)
            subAddInKey.SetValue("LoadBehavior", 3, RegistryValueKind.DWord)
            ' Count rises on every registration, even when the values were already present.
            IncrementCounter(addInKey)
        Catch ex As Exception
            Throw
        Finally
            If subAddInKey IsNot Nothing Then subAddInKey.Close()
            If addInKey IsNot Nothing Then addInKey.Close()
            If profileKey IsNot Nothing Then profileKey.Close()
            If baseKey IsNot Nothing Then baseKey.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Undoes RegisterAllUsersAddIn for one root and view. It returns early unless both the add-in
    ''' key and its Create subkey exist. Otherwise it deletes the Create tree, adds an empty
    ''' Delete\Software\Microsoft\Office\Excel\Addins\&lt;addinName&gt; key and increments Count.
    ''' User Settings is opened read-only because only the add-in key changes.
    ''' </summary>
    Private Shared Sub RemoveAllUsersAddIn(addinName As String, view As Microsoft.Win32.RegistryView, root As String)
        Dim baseKey As RegistryKey = Nothing
        Dim profileKey As RegistryKey = Nothing
        Dim addInKey As RegistryKey = Nothing
        Dim subAddInKey As RegistryKey = Nothing
        Dim deleteAddInKey As RegistryKey = Nothing
        Dim deleteKeyName = "Delete\Software\Microsoft\Office\Excel\Addins\" + addinName
        Try
            baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view)
            profileKey = baseKey.OpenSubKey(root + "\User Settings")
            If profileKey Is Nothing Then Return
            addInKey = profileKey.OpenSubKey(addinName, True)
            If addInKey Is Nothing Then Return
            subAddInKey = addInKey.OpenSubKey("Create")
            If subAddInKey Is Nothing Then Return
            Try
                addInKey.DeleteSubKeyTree("Create")
            Catch ae As ArgumentException
            End Try
            deleteAddInKey = addInKey.OpenSubKey(deleteKeyName)
            If deleteAddInKey Is Nothing Then
                deleteAddInKey = addInKey.CreateSubKey(deleteKeyName)
            End If
            IncrementCounter(addInKey)
        Catch ex As Exception
            Throw
        Finally
            If subAddInKey IsNot Nothing Then subAddInKey.Close()
            If deleteAddInKey IsNot Nothing Then deleteAddInKey.Close()
            If addInKey IsNot Nothing Then addInKey.Close()
            If profileKey IsNot Nothing Then profileKey.Close()
            If baseKey IsNot Nothing Then baseKey.Close()
        End Try

    End Sub
    ''' <summary>
    ''' On a 64-bit OS both views are written, 32-bit first, while on a 32-bit OS only Registry32 is
    ''' written. Each of the first two roots where Excel is found gets the User Settings
    ''' registration in every view.
    ''' </summary>
    Public Shared Sub RegisterAllUsersAddIn(addinName As String, description As String, manifest As String)
        Dim views = If(Environment.Is64BitOperatingSystem,
            New RegistryView() {
                RegistryView.Registry32,
                RegistryView.Registry64
            },
            New RegistryView() {
                RegistryView.Registry32
            })

        Dim officeRoots() As String = New String() {"SOFTWARE\Microsoft\Office\12.0",
            "SOFTWARE\Microsoft\Office\14.0"}
        For Each root In officeRoots
            If Not IsExcelInstalled(root) Then

                Continue For
            End If

            For Each view In views
                RegisterAllUsersAddIn(addinName, description, manifest, view, root)
            Next
        Next
        ' For this root the machine Addins key is written directly in each view, and only when
        ' Excel is found. The Addins path itself does not contain the root.
        officeRoots = New String() {"SOFTWARE\Microsoft\Office\15.0"}
        For Each root In officeRoots

            If Not IsExcelInstalled(root) Then

                Continue For
            End If
            For Each view In views
                RegisterLocalMachineAddIn(addinName, description, manifest, view)
            Next
            Exit For
        Next
    End Sub
    ''' <summary>
    ''' Removes from every root and view without checking for an Excel install, because each helper
    ''' returns quietly when its keys are missing. It then deletes the machine Addins entry in each
    ''' view.
    ''' </summary>
    Public Shared Sub RemoveAllUsersAddIn(addinName As String)

        Dim views = If(Environment.Is64BitOperatingSystem,
            New RegistryView() {
                RegistryView.Registry32,
                RegistryView.Registry64
            },
            New RegistryView() {
                RegistryView.Registry32
            })

        Dim officeRoots() As String = New String() {"SOFTWARE\Microsoft\Office\12.0",
          "SOFTWARE\Microsoft\Office\14.0", "SOFTWARE\Microsoft\Office\15.0"}

        For Each root In officeRoots

            For Each view In views
                RemoveAllUsersAddIn(addinName, view, root)
            Next

        Next

        For Each view In views
            RemoveLocalMachineAddIn(addinName, view)
        Next

    End Sub
End Class
End Namespace
