' Exposes option-code worksheet functions from a COM-visible class that Excel loads as an add-in.
' Every parser finds the option letter the same way: it takes the first '1' or '2' in the code and
' then the first 'C' or 'P' after it. The six characters before that letter are read as yyMMdd,
' the text before them is the symbol, and the text after it is the strike. The public OptionCode
' sorts loose arguments into those four parts and hands them to the shared overload that builds
' the zero-padded code. Blank input returns an empty string and bad input returns the error value
' from ErrValue.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop


Namespace SaveToDB

    ''' <summary>
    ''' The fixed Guid keeps the CLSID stable, and the registration functions below build their
    ''' registry paths from it. With ClassInterfaceType.None, COM clients see only the implemented
    ''' interfaces, not a generated class interface.
    ''' </summary>
    <ComVisible(True), Guid("CF0170F1-310E-421F-87DF-C177753EEDD8")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class XLFunctions
        Implements IXLFunctions, Extensibility.IDTExtensibility2

        ''' <summary>
        ''' Set by OnConnection and cleared by OnDisconnection. It is Nothing when the host object
        ''' is not an Excel application.
        ''' </summary>
        Private Property Application As Excel.Application
        ''' <summary>
        ''' Cached the first time ConnectAddIn resolves the SaveToDB COM add-in, so later calls
        ''' return without another lookup.
        ''' </summary>
        Private Property AddIn As IAddInUtilities


        ''' <summary>
        ''' Returns False until OnConnection has stored an application. A COMException from the
        ''' COMAddIns lookup also gives False and leaves AddIn unset, so the next call tries the
        ''' lookup again.
        ''' </summary>
        Private Function ConnectAddIn() As Boolean
            If (Application Is Nothing) Then Return False
            If (AddIn IsNot Nothing) Then Return True
            Try
                AddIn = DirectCast(Application.COMAddIns.Item("SaveToDB").Object, IAddInUtilities)
                Return True
            Catch ex As COMException
                Return False
            End Try
        End Function

#Region " Option Code "

        ''' <summary>
        ''' Parses a code with ParseOptionCode, which drops a leading '.', and rebuilds it in the
        ''' padded form of the shared OptionCode.
        ''' </summary>
        Public Function OptionCodeFromTOS(OptionCode As Object) As Object Implements IXLFunctions.OptionCodeFromTOS
            If (OptionCode Is Nothing) Then Return String.Empty
            ' For a multi-cell range only the top-left cell is read. An empty cell then falls
            ' through to the next Nothing check.
            If TypeOf OptionCode Is Excel.Range Then OptionCode = DirectCast(DirectCast(OptionCode, Excel.Range).Cells(1, 1), Excel.Range).Value
            If (OptionCode Is Nothing) Then Return String.Empty
            ' A number or date cell is not text, so it gives the error value instead of a code.
            If Not TypeOf OptionCode Is String Then Return ErrValue()
            If String.IsNullOrEmpty(CStr(OptionCode)) Then Return String.Empty

            Dim Symbol As String = Nothing
            Dim ExpDate As Date = Nothing
            Dim OptionType As String = Nothing
            Dim Strike As Double = Nothing
            If Not ParseOptionCode(CStr(OptionCode), Symbol, ExpDate, OptionType, Strike) Then Return ErrValue()

            ' Calls the shared overload directly by type name. This skips the argument sorting of
            ' the public OptionCode.
            Return XLFunctions.OptionCode(Symbol, ExpDate, OptionType, Strike)
        End Function

        ''' <summary>
        ''' Produces a dot-prefixed code with an unpadded strike. For example, a parsed strike of
        ''' 150 is written as "150" and 12.5 as "12.5", from the "G" format.
        ''' </summary>
        Public Function OptionCodeToTOS(OptionCode As Object) As Object Implements IXLFunctions.OptionCodeToTOS
            If (OptionCode Is Nothing) Then Return String.Empty
            If TypeOf OptionCode Is Excel.Range Then OptionCode = DirectCast(DirectCast(OptionCode, Excel.Range).Cells(1, 1), Excel.Range).Value
            If (OptionCode Is Nothing) Then Return String.Empty
            If Not TypeOf OptionCode Is String Then Return ErrValue()
            If String.IsNullOrEmpty(CStr(OptionCode)) Then Return String.Empty

            Dim Symbol As String = Nothing
            Dim ExpDate As Date = Nothing
            Dim OptionType As String = Nothing
            Dim Strike As Double = Nothing
            If Not ParseOptionCode(CStr(OptionCode), Symbol, ExpDate, OptionType, Strike) Then Return ErrValue()

            ' ParseOptionCode only ever sets "CALL" or "PUT", so the first letter here is C or P
            ' after a successful parse.
            Select Case OptionType.Substring(0, 1).ToUpperInvariant()
                Case "C", "P"
                    Return "." & Symbol.ToUpperInvariant() & ExpDate.ToString("yyMMdd", Globalization.CultureInfo.InvariantCulture) &
                        OptionType.Substring(0, 1).ToUpperInvariant() & Strike.ToString("G", Globalization.CultureInfo.InvariantCulture)
                Case Else
                    Return ErrValue()
            End Select
        End Function

        ''' <summary>
        ''' If OptionCode returns the error value, that object is not a String, so OptionCodeToTOS
        ''' turns it into the error value again. An empty result stays empty.
        ''' </summary>
        Public Function OptionCodeTOS(Symbol As Object, ExpDate As Object, OptionType As Object, Strike As Object) As Object Implements IXLFunctions.OptionCodeTOS
            Dim Code As Object = Me.OptionCode(Symbol, ExpDate, OptionType, Strike)
            Return [OptionCodeToTOS](Code)
        End Function

        ''' <summary>
        ''' Sorts up to four loosely ordered arguments by runtime type. Positive doubles become
        ''' strike or date-serial candidates, Dates go to the expiry, and C/P/CALL/PUT strings count
        ''' as option types. Any other string is kept in Options2 for a later strike, date or symbol
        ''' pass.
        ''' </summary>
        Public Function OptionCode(Symbol As Object, ExpDate As Object, OptionType As Object, Strike As Object) As Object Implements IXLFunctions.OptionCode

            Dim Options As IList(Of Object) = New List(Of Object) From {Symbol, ExpDate, OptionType, Strike}
            Dim Strings As IList(Of String) = New List(Of String)
            Dim Doubles As IList(Of Double) = New List(Of Double)
            Dim Dates As IList(Of Date) = New List(Of Date)
            Dim Options2 As IList(Of String) = New List(Of String)

            For i = 0 To Options.Count - 1
                ' Any missing or empty argument makes the whole result an empty string rather than
                ' an error, so partly filled rows stay blank.
                If (Options(i) Is Nothing) Then Return String.Empty
                If TypeOf Options(i) Is Excel.Range Then Options(i) = DirectCast(DirectCast(Options(i), Excel.Range).Cells(1, 1), Excel.Range).Value
                If (Options(i) Is Nothing) Then Return String.Empty
                Dim Value = Options(i)
                If TypeOf Value Is Double Then
                    Dim Double1 As Double = CDbl(Value)
                    ' Zero or a negative number gives the error value, so a Strike1 of 0.0 later
                    ' always means that no numeric strike was supplied.
                    If Double1 <= 0.0 Then Return ErrValue()
                    Doubles.Add(Double1)
                ElseIf TypeOf Value Is Date Then
                    Dates.Add(CDate(Value))
                ElseIf TypeOf Value Is String Then
                    Dim String1 = CStr(Value)
                    If (String.IsNullOrEmpty(String1)) Then Return String.Empty
                    Select Case String1.ToUpperInvariant()
                        ' A symbol spelled like an option type lands here too. Strings.Count = 2
                        ' below treats the first such string as the symbol.
                        Case "C", "P", "CALL", "PUT"
                            Strings.Add(String1)
                        Case Else
                            Options2.Add(String1)
                    End Select
                Else
                    Return ErrValue()
                End If
            Next

            Dim Symbol1 As String = Nothing, ExpDate1 As Date = Nothing, OptionType1 As String = Nothing, Strike1 As Double = 0.0
            Select Case Dates.Count
                Case 0 'N/A
                Case 1
                    ExpDate1 = Dates(0)
                Case Else
                    Return ErrValue()
            End Select
            Select Case Doubles.Count
                Case 0 'N/A
                Case 1
                    Strike1 = Doubles(0)
                Case 2
                    ' ExpDate1 is above Date.MinValue only when a Date argument was already taken,
                    ' so two doubles on top of it are ambiguous.
                    If ExpDate1 > Date.MinValue Then Return ErrValue()
                    ' Whichever double is at least 32874 is read as an OLE Automation date serial
                    ' and the other as the strike. When both qualify, the first one wins. When
                    ' neither does, the result is the error value.
                    If (Doubles(0) >= 32874) Then
                        ExpDate1 = Date.FromOADate(Doubles(0))
                        Strike1 = Doubles(1)
                    ElseIf (Doubles(1) >= 32874) Then
                        ExpDate1 = Date.FromOADate(Doubles(1))
                        Strike1 = Doubles(0)
                    Else
                        Return ErrValue()
                    End If
                Case Else
                    Return ErrValue()
            End Select
            ' No option-type string at all, or three or more, gives the error value. With two, the
            ' first is the symbol and the second is the type.
            Select Case Strings.Count
                Case 1
                    OptionType1 = Strings(0)
                Case 2
                    Symbol1 = Strings(0)
                    OptionType1 = Strings(1)
                Case Else
                    Return ErrValue()
            End Select

            If Strike1 = 0.0 Then
                'look for the strike
                For i = Options2.Count - 1 To 0 Step -1
                    Dim Strike2 As Double
                    If Double.TryParse(Options2(i), Globalization.NumberStyles.Number,
                                       Globalization.CultureInfo.InvariantCulture, Strike2) Then
                        Strike1 = Strike2
                        Options2.RemoveAt(i)
                        Exit For
                    End If
                Next
            End If
            ' A Date compares equal to Nothing only at Date.MinValue, which means that neither a
            ' Date nor a date serial was found.
            If ExpDate1 = Nothing Then
                'look for the Expiration Date
                For i = Options2.Count - 1 To 0 Step -1
                    Dim ExpDate2 As Date
                    ' Only these exact invariant-culture patterns are tried. The matched string is
                    ' removed so that only the symbol should remain.
                    If Date.TryParseExact(Options2(i),
                                           {"yyyy-MM-dd", "yyMMdd", "yyyyMMdd", "MMMdd,yy", "MMMdd\'yy", "M/d/yy", "M/d/yyyy"},
                                           Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.NoCurrentDateDefault, ExpDate2) Then
                        ExpDate1 = ExpDate2
                        Options2.RemoveAt(i)
                        Exit For
                    End If
                Next
            End If
            ' Exactly one leftover string becomes the symbol. With none, a symbol must already
            ' have come from two type strings. Two or more leftovers are ambiguous.
            Select Case Options2.Count
                Case 1
                    Symbol1 = Options2(0)
                Case 0
                    If String.IsNullOrEmpty(Symbol1) Then Return ErrValue()
                Case Else
                    Return ErrValue()
            End Select

            ' The typed locals make this call bind to the private shared overload rather than
            ' recurse into this one.
            Return [OptionCode](Symbol1, ExpDate1, OptionType1, Strike1)
        End Function

        ''' <summary>
        ''' If no expiry was found, expDate is still Date.MinValue and is formatted as such.
        ''' </summary>
        Private Shared Function OptionCode(symbol As String, expDate As Date, optionType As String, strike As Double) As Object

            If (String.IsNullOrEmpty(symbol)) Then Return String.Empty
            If (String.IsNullOrEmpty(optionType)) Then Return String.Empty
            If (strike = 0.0) Then Return ErrValue()

            Select Case optionType.Substring(0, 1).ToUpperInvariant()
                Case "C", "P"
                    ' The strike is scaled by 1000 and padded to eight digits. For example, 150
                    ' becomes "00150000" and 12.5 becomes "00012500". Any digits past thousandths
                    ' are rounded by the custom format.
                    Return symbol.ToUpperInvariant() & expDate.ToString("yyMMdd", Globalization.CultureInfo.InvariantCulture) &
                        optionType.Substring(0, 1).ToUpperInvariant() & (strike * 1000).ToString("00000000", Globalization.CultureInfo.InvariantCulture)
                Case Else
                    Return ErrValue()
            End Select
        End Function

        Public Function OptionSymbol(OptionCode As String) As Object Implements IXLFunctions.OptionSymbol
            If (String.IsNullOrEmpty(OptionCode)) Then Return String.Empty
            ' The search assumes the two-digit year starts with 1 or 2. A '1' or '2' inside the
            ' symbol moves the start earlier, but the C/P search below still begins from there.
            Dim start = OptionCode.IndexOfAny({"1"c, "2"c})
            If (start < 0) Then Return ErrValue()
            start = OptionCode.IndexOfAny({"C"c, "P"c}, start)
            ' At least seven characters must come before the letter, enough for six date digits
            ' and some text before them. The letter must also have strike text after it. For
            ' example, in "XYZ" plus six digits plus "C00150000", start is 9 and the symbol is
            ' "XYZ".
            If (start < 7) OrElse (start = OptionCode.Length - 1) Then Return ErrValue()
            Dim symbol As String = OptionCode.Substring(0, start - 6).Trim()
            ' A lone "." is kept as the symbol; only a dot followed by other text is stripped.
            If (symbol.Length > 1) AndAlso (symbol.StartsWith(".", StringComparison.Ordinal)) Then
                symbol = symbol.Substring(1)
            End If
            Return symbol
        End Function

        Public Function OptionStockSymbol(OptionCode As String) As Object Implements IXLFunctions.OptionStockSymbol
            If (String.IsNullOrEmpty(OptionCode)) Then Return String.Empty
            Dim start = OptionCode.IndexOfAny({"1"c, "2"c})
            If (start < 0) Then Return ErrValue()
            start = OptionCode.IndexOfAny({"C"c, "P"c}, start)
            If (start < 7) OrElse (start = OptionCode.Length - 1) Then Return ErrValue()
            Dim symbol As String = OptionCode.Substring(0, start - 6).Trim()
            If (symbol.Length > 1) AndAlso (symbol.StartsWith(".", StringComparison.Ordinal)) Then
                symbol = symbol.Substring(1)
            End If
            ' A trailing 1, 2, 7 or 8 is dropped from symbols longer than one character, so the
            ' base symbol is returned without that digit.
            If (symbol.Length > 1) Then
                Dim Last1 = symbol.Substring(symbol.Length - 1, 1)
                If (Last1.IndexOfAny({"1"c, "2"c, "7"c, "8"c}) = 0) Then
                    symbol = symbol.Substring(0, symbol.Length - 1)
                End If
            End If
            Return symbol
        End Function

        Public Function OptionExpDate(OptionCode As String) As Object Implements IXLFunctions.OptionExpDate
            If (String.IsNullOrEmpty(OptionCode)) Then Return String.Empty
            Dim start = OptionCode.IndexOfAny({"1"c, "2"c})
            If (start < 0) Then Return ErrValue()
            start = OptionCode.IndexOfAny({"C"c, "P"c}, start)
            If (start < 7) OrElse (start = OptionCode.Length - 1) Then Return ErrValue()
            Dim ExpDate As Date
            ' Only the six characters before the option letter are parsed, with exact yyMMdd.
            If (Not Date.TryParseExact(OptionCode.Substring(start - 6, 6), "yyMMdd",
                                       Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.NoCurrentDateDefault, ExpDate)) Then Return ErrValue()
            Return ExpDate
        End Function

        Public Function OptionType(OptionCode As String) As Object Implements IXLFunctions.OptionType
            If (String.IsNullOrEmpty(OptionCode)) Then Return String.Empty
            Dim start = OptionCode.IndexOfAny({"1"c, "2"c})
            If (start < 0) Then Return ErrValue()
            start = OptionCode.IndexOfAny({"C"c, "P"c}, start)
            If (start < 7) OrElse (start = OptionCode.Length - 1) Then Return ErrValue()
            Dim Type1 = OptionCode.Substring(start, 1)
            ' Any letter other than C, which can only be P here, is reported as "PUT".
            If Type1 = "C" Then
                Return "CALL"
            Else
                Return "PUT"
            End If

        End Function

        Public Function OptionStrike(OptionCode As String) As Object Implements IXLFunctions.OptionStrike
            ' Blank input returns Nothing here, unlike the empty string that the other parsers
            ' return.
            If (String.IsNullOrEmpty(OptionCode)) Then Return Nothing
            Dim start = OptionCode.IndexOfAny({"1"c, "2"c})
            If (start < 0) Then Return ErrValue()
            start = OptionCode.IndexOfAny({"C"c, "P"c}, start)
            If (start < 7) OrElse (start = OptionCode.Length - 1) Then Return ErrValue()
            Dim Strike As String = OptionCode.Substring(start + 1)
            Dim StrikeValue As Double
            ' These styles allow leading spaces and a decimal point but no sign, thousands
            ' separators or trailing spaces, so such text gives the error value.
            If (Not Double.TryParse(Strike, Globalization.NumberStyles.AllowLeadingWhite Or Globalization.NumberStyles.AllowDecimalPoint,
                                      Globalization.CultureInfo.InvariantCulture, StrikeValue)) Then Return ErrValue()
            ' Without a decimal point, the strike's digit count sets the scale. Eight digits are
            ' divided by 1000, so "00150000" gives 150. Seven digits are divided by 100 and six by
            ' 10. Any other length is taken as written.
            If (Not Strike.Contains(".")) Then
                Select Case Strike.Length
                    Case 8 : StrikeValue = StrikeValue / 1000
                    Case 7 : StrikeValue = StrikeValue / 100
                    Case 6 : StrikeValue = StrikeValue / 10
                End Select
            End If
            Return StrikeValue
        End Function

        ''' <summary>
        ''' Applies the same location rules as the single-part parsers and fills all four
        ''' out-parameters. It returns False on the first failure, so callers must ignore the
        ''' outputs then.
        ''' </summary>
        Friend Shared Function ParseOptionCode(optionCode As String, ByRef symbol As String, ByRef expDate As Date,
                                             ByRef optionType As String, ByRef strike As Double) As Boolean
            If (String.IsNullOrEmpty(optionCode)) Then Return False
            Dim start = optionCode.IndexOfAny({"1"c, "2"c})
            If (start < 0) Then Return False
            start = optionCode.IndexOfAny({"C"c, "P"c}, start)
            If (start < 7) OrElse (start = optionCode.Length - 1) Then Return False
            ' The type is set before the date and strike checks, so a later failure can leave
            ' optionType assigned.
            If (optionCode.Substring(start, 1) = "C") Then
                optionType = "CALL"
            Else
                optionType = "PUT"
            End If
            If (Not Date.TryParseExact(optionCode.Substring(start - 6, 6), "yyMMdd",
                                       Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.NoCurrentDateDefault, expDate)) Then Return False
            Dim strikeText As String = optionCode.Substring(start + 1)
            If (Not Double.TryParse(strikeText, Globalization.NumberStyles.AllowLeadingWhite Or Globalization.NumberStyles.AllowDecimalPoint,
                                      Globalization.CultureInfo.InvariantCulture, strike)) Then Return False
            If (Not strikeText.Contains(".")) Then
                Select Case optionCode.Substring(start + 1).Length
                    Case 8 : strike = strike / 1000
                    Case 7 : strike = strike / 100
                    Case 6 : strike = strike / 10
                End Select
            End If
            ' Unlike OptionSymbol, this path does not trim the symbol.
            symbol = optionCode.Substring(0, start - 6)
            If (symbol.Length > 1) AndAlso (symbol.StartsWith(".", StringComparison.Ordinal)) Then
                symbol = symbol.Substring(1)
            End If
            Return True
        End Function

        Private Shared Function ErrValue() As Object
            ' All invalid-input paths share this single error value from the ExcelCore helper.
            Return Galtario.ExcelCore.ExcelFunctions.CVErr(Galtario.ExcelCore.ExcelFunctions.CVErrEnum.ErrValue)
        End Function

#End Region

#Region "AddIn handlers"

        Public Sub OnConnection(Application As Object, ConnectMode As Extensibility.ext_ConnectMode, _
                                AddInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
            ' TryCast leaves Application as Nothing for a non-Excel host, which makes ConnectAddIn
            ' return False.
            Me.Application = TryCast(Application, Excel.Application)
        End Sub

        Public Sub OnDisconnection(RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
            Me.Application = Nothing
        End Sub

        Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        End Sub

        Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
        End Sub

        Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        End Sub

        <System.Runtime.InteropServices.ComRegisterFunction()> _
        Private Shared Sub RegisterFunction(type As Type)
            ' Creates an empty Programmable subkey under this class's CLSID key. The Using block
            ' only disposes the new key.
            Using Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(GetSubKeyName(type, "Programmable"))
            End Using
            Using key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(GetSubKeyName(type, "InprocServer32"), True)
                ' Points the default value of InprocServer32 at mscoree.dll in the system
                ' directory. This assumes COM registration has already created that key; otherwise
                ' OpenSubKey returns Nothing.
                key.SetValue("", Environment.SystemDirectory + "\mscoree.dll", Microsoft.Win32.RegistryValueKind.String)
            End Using
        End Sub

        <System.Runtime.InteropServices.ComUnregisterFunction()> _
        Private Shared Sub UnregisterFunction(type As Type)
            ' Passing False means a missing Programmable key is ignored instead of throwing.
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKey(GetSubKeyName(type, "Programmable"), False)
        End Sub

        ''' <summary>
        ''' Builds a path of the form CLSID\{GUID}\subKey, with the GUID text upper-cased.
        ''' </summary>
        Private Shared Function GetSubKeyName(type As Type, subKeyName As String) As String
            Dim s As New System.Text.StringBuilder()
            s.Append("CLSID\{")
            s.Append(type.GUID.ToString().ToUpperInvariant())
            s.Append("}\")
            s.Append(subKeyName)
            Return s.ToString
        End Function

#End Region

    End Class

End Namespace
