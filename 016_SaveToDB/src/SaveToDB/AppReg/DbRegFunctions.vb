' Works out how many trial days remain and which registered edition is active, and records install
' details in an INI file under local application data. GetDaysLeft reconciles the in-memory
' InstallDate with the date stored through DbRegistry. On first run it seeds that stored date and
' copies registration data from older versions. CheckActivationCode checks the product,
' registration and activation codes in turn. Only when all of them pass does it store the negated
' product number in RegVersion, which GetDaysLeft then returns in place of a day count.
' SaveRegIniFile writes the INI file once. CheckRegIniFile uses the creation times of that file
' and its folder to move the stored install date earlier.
Imports System.IO
Imports System.UnauthorizedAccessException
Imports System.Security
Imports System.NotSupportedException
Imports System.Text

Namespace SaveToDB.AppReg
    Friend NotInheritable Class DbRegFunctions
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Stays 0 until CheckActivationCode succeeds, then holds the negated product number.
        ''' GetDaysLeft returns it unchanged whenever it is negative.
        ''' </summary>
        Friend Shared RegVersion As Integer = 0
        ''' <summary>
        ''' Cached copy of the registry install date; Date.MinValue means it has not been read yet
        ''' or the registry has none.
        ''' </summary>
        Friend Shared RegInstallDate As DateTime = Date.MinValue
        ''' <summary>
        ''' Date the trial countdown runs from. GetDaysLeft may move it earlier to the stored
        ''' registry date, never later.
        ''' </summary>
        Friend Shared InstallDate As DateTime = DateTime.MinValue

        ''' <summary>
        ''' Returns a negative RegVersion as is; otherwise returns 30 minus whole days since
        ''' InstallDate. It returns 0 past 30 days or when the clock is more than one day behind.
        ''' Examples: installed 10 days ago gives 20, today gives 30, 30 days ago gives 0, and
        ''' tomorrow (nDays -1) gives 31.
        ''' </summary>
        Friend Shared Function GetDaysLeft() As Integer
            If RegInstallDate = Date.MinValue Then
                ' Try to get Install Date from the new registry key - for any user (HKLM or HKCU)
                RegInstallDate = DbRegistry.InstallDate
            End If
            ' Still MinValue after the registry read means no date was ever stored, so the current
            ' InstallDate becomes the stored one.
            If RegInstallDate = Date.MinValue Then
                ' This is the first run
                DbRegistry.InstallDate = InstallDate
                RegInstallDate = InstallDate
                ' Copy Reg information from previous versions
                DbRegRegistry.CopyRegInfo("SaveToDB\3.0")
                DbRegRegistry.CopyRegInfo("SaveToDB\2.0")
            Else
                ' The earlier of the two dates is kept, so days count from the first recorded
                ' install rather than from a later in-memory value.
                If InstallDate > RegInstallDate Then
                    ' Optimization
                    InstallDate = RegInstallDate
                End If
            End If


            ' A negative RegVersion is set only by a successful CheckActivationCode, so a
            ' registered copy skips the day count.
            If RegVersion < 0 Then
                Return RegVersion
            End If

            Dim nDays As Integer
            Dim tspSinceInstall As TimeSpan

            ' TimeSpan.Days truncates toward zero, so a partial day counts as none.
            tspSinceInstall = DateTime.Today - InstallDate
            nDays = tspSinceInstall.Days
            If nDays > 30 Then
                Return 0
            End If
            ' A difference of exactly -1 is tolerated and yields 31; anything lower returns 0.
            If nDays < -1 Then
                ' Time is set back
                Return 0
            Else
                Return 30 - nDays
            End If

        End Function

        ''' <summary>
        ''' Each failed step returns early and leaves RegVersion and the edition flags unchanged, so
        ''' they change only after every check has passed.
        ''' </summary>
        Friend Shared Sub CheckActivationCode()

            Dim sPCode As String = DbRegRegistry.ProductCode
            If String.IsNullOrEmpty(sPCode) Then
                Return
            End If

            Dim prodCode As New PCode(sPCode)

            If Not prodCode.VerifyCode() Then
                Return
            End If
            Dim sRCode As String
            sRCode = DbRegRegistry.RegistrationCode
            If String.IsNullOrEmpty(sRCode) Then
                Return
            End If
            ' The registration check also depends on Licensee, so changing the stored name or
            ' company fields makes it fail.
            If Not RCode.Verify(sPCode, sRCode, DbRegRegistry.Licensee) Then
                Return
            End If

            Dim sACode As String
            sACode = DbRegRegistry.ActivationCode
            If Not ACode.Verify(sRCode, sACode) Then
                Return
            End If

            ' CShort throws OverflowException if the negated product number falls outside the
            ' Short range.
            RegVersion = CShort(-prodCode.Product)

            ' Both flags are set from the product number on every successful run, so at most one
            ' of them is True.
            DbConnectedObjectInfo.isXE = (prodCode.Product = 100)
            DbConnectedObjectInfo.isPE = (prodCode.Product = 102)

        End Sub

        ''' <summary>
        ''' Mirrors DbRegRegistry.IsCodeOK. Unlike CheckActivationCode, it does not call
        ''' PCode.VerifyCode and changes no state.
        ''' </summary>
        Friend Shared Function IsCodeOK() As Boolean

            Dim sPCode As String = DbRegRegistry.ProductCode
            Dim sRCode As String = DbRegRegistry.RegistrationCode
            Dim sACode As String = DbRegRegistry.ActivationCode
            If String.IsNullOrEmpty(sPCode) OrElse String.IsNullOrEmpty(sRCode) OrElse String.IsNullOrEmpty(sACode) Then
                Return False
            End If

            If Not ACode.Verify(sRCode, sACode) OrElse Not RCode.Verify(sPCode, sRCode, DbRegRegistry.Licensee) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' The file is written only when it does not exist yet, so the content from the first
        ''' successful write is kept. Folder and write failures are swallowed. If the folder cannot
        ''' be created, the later write fails quietly.
        ''' </summary>
        Friend Shared Sub SaveRegIniFile()

            Dim sb As StringBuilder
            Dim iniFile As String

            Dim SaveDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Galtario\SaveToDB5")
            If Not Directory.Exists(SaveDir) Then
                Try
                    Directory.CreateDirectory(SaveDir)
                Catch ex As IOException
                Catch ex As UnauthorizedAccessException
                Catch ex As NotSupportedException
                End Try
            End If
            iniFile = Path.Combine(SaveDir, "savetodb.ini")
            sb = New StringBuilder
            sb.AppendLine("[Install]")
            ' CodeBase is a file URI; Uri.LocalPath turns it into a disk path, whose folder is
            ' recorded.
            sb.AppendFormat(Globalization.CultureInfo.InvariantCulture, "InstallDirectory={0}", System.IO.Path.GetDirectoryName(New System.Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath))
            sb.AppendLine()

            ' Writes RegInstallDate, which stays Date.MinValue unless GetDaysLeft has run first.
            sb.AppendFormat(Globalization.CultureInfo.InvariantCulture, "InstallDate={0}", RegInstallDate)
            sb.AppendLine()

            ' Only major and minor are kept, e.g. a version 5.0.x.y is written as 5.0.
            With Reflection.Assembly.GetExecutingAssembly.GetName.Version()
                sb.AppendFormat(Globalization.CultureInfo.InvariantCulture, "InstallVersion={0}", String.Format(Globalization.CultureInfo.InvariantCulture, "{0}.{1}", .Major, .Minor))

            End With
            sb.AppendLine()

            sb.Append("InstallLanguages=")
            Dim separator As String = ""
            ' Cultures are joined by single spaces with no leading or trailing separator, e.g.
            ' "en-US ru-RU".
            For Each lang As System.Windows.Forms.InputLanguage In System.Windows.Forms.InputLanguage.InstalledInputLanguages()
                sb.Append(separator)
                sb.Append(lang.Culture)
                separator = " "
            Next
            sb.AppendLine()
            Try
                If Not File.Exists(iniFile) Then
                    File.WriteAllText(iniFile, sb.ToString())
                End If
            Catch ex As DirectoryNotFoundException
            Catch ex As FileNotFoundException
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            Catch ex As System.Security.SecurityException
            Catch ex As NotSupportedException
            End Try


        End Sub

        ''' <summary>
        ''' Looks at the INI file's creation time first and the folder's second. It writes an
        ''' earlier date only to DbRegistry.InstallDate; the InstallDate and RegInstallDate fields
        ''' in memory stay as they are.
        ''' </summary>
        Friend Shared Sub CheckRegIniFile()
            Dim iniFile As String
            Dim SaveDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Galtario\SaveToDB5")
            iniFile = Path.Combine(SaveDir, "savetodb.ini")
            Dim dtTest As DateTime
            Try
                If File.Exists(iniFile) Then
                    Dim fiInfo As New FileInfo(iniFile)
                    dtTest = fiInfo.CreationTime
                    ' When the file predates InstallDate, that date is stored and the folder is
                    ' not checked.
                    If dtTest < InstallDate Then
                        DbRegistry.InstallDate = dtTest
                        Return
                    End If

                    Dim diInfo As New DirectoryInfo(SaveDir)
                    dtTest = diInfo.CreationTime
                    If dtTest < InstallDate Then
                        DbRegistry.InstallDate = dtTest
                    End If
                ElseIf Directory.Exists(SaveDir) Then

                    ' Without the file, the folder alone can still supply an earlier date.
                    Dim diInfo As New DirectoryInfo(SaveDir)
                    dtTest = diInfo.CreationTime
                    If dtTest < InstallDate Then
                        DbRegistry.InstallDate = dtTest
                    End If

                End If
            Catch ex As IOException
            Catch ex As Security.SecurityException
            End Try

        End Sub

    End Class

End Namespace
