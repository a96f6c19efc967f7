Imports System.Diagnostics
Imports System.IO
Imports System.Xml.Linq

Public Class AddInStartTests

    ''' <summary>
    ''' The Excel host of stubs/ loads the add-in as VSTO does (ThisAddIn: Initialize, the automation
    ''' object, CreateRibbonExtensibilityObject, Startup), lists the ribbon through the add-in's
    ''' callbacks and closes, which runs Shutdown. A message box or a failing callback fails the test.
    ''' </summary>
    <Fact>
    Public Sub AddInStartsInHostAndAnswersForEveryRibbonControl()
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim addIn As String = Path.Combine(dir, "SaveToDB.dll")
        ' As installed: translations beside the add-in (the folder's creation time is the install date).
        Directory.CreateDirectory(Path.Combine(dir, "Languages"))
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(dir, "ExcelHost.exe") & """ """ & addIn & """ --list") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim output As String, errors As String
        Using p As Process = Process.Start(psi)
            Dim errorTask = p.StandardError.ReadToEndAsync()
            output = p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(120000), "the host did not close")
            errors = errorTask.Result
            Assert.True(p.ExitCode = 0, errors)
        End Using
        Assert.DoesNotContain("failed to load", errors)
        Assert.DoesNotContain("Ribbon callback", errors)
        Assert.Contains("group GroupTableData: SaveToDB" & vbLf, output.Replace(vbCr, ""))
        Assert.Contains("group GroupSaveToDB: TableViews" & vbLf, output.Replace(vbCr, ""))

        Dim xml As XDocument
        Using s As Stream = Reflection.Assembly.LoadFrom(addIn).GetManifestResourceStream("RibbonSaveToDB.xml")
            xml = XDocument.Load(s)
        End Using
        Dim lines As String() = output.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        For Each id As String In xml.Descendants().Select(Function(e) CStr(e.Attribute("id"))).Where(Function(i) i IsNot Nothing)
            Assert.True(lines.Any(Function(l) l.TrimStart().StartsWith(id & ":", StringComparison.Ordinal) OrElse l.Contains(" " & id & ":")), id & " is not listed")
        Next
    End Sub

End Class
