' Holds per-workbook state for one Excel workbook: the culture used when retrieving data, plus
' name-keyed caches of task parts, query lists, list objects, parameters and named ranges. The
' data culture has two levels. The first is a process-wide default, read lazily from the registry
' setting and written back when set. The second is a per-workbook choice, loaded from the workbook
' options in the constructor and written back through SaveWorkbookOptions whenever
' IsDefaultDataLanguage or DataCultureInfo is set. In both stores the text "No translation" means
' an explicit absence of culture, while an empty workbook value means "use the default". The
' collections are created once and returned by reference, so callers fill and clear them directly.
Imports Galtario.Data

Namespace SaveToDB
    ''' <summary>
    ''' Store information about the workbook
    ''' </summary>
    Friend Class DbWorkbook
        Private WithEvents _Workbook As Microsoft.Office.Interop.Excel.Workbook

        Public Sub New(ByVal wb As Microsoft.Office.Interop.Excel.Workbook)
            _Workbook=wb
            
            ' Must follow the assignment above, because LoadWorkbookOptions reads the Workbook
            ' property.
            LoadWorkbookOptions
        End Sub
        
        Friend ReadOnly Property Workbook As Microsoft.Office.Interop.Excel.Workbook
            Get
                Return _Workbook
            End Get
        End Property

        ''' <summary>
        ''' Language used to retrieve the data
        ''' </summary>
        Private Shared _DefaultDataCultureInfo As System.Globalization.CultureInfo
        ''' <summary>
        ''' Makes the registry read happen once per process even when it yields Nothing, so an
        ''' unknown or "No translation" value is not retried on later calls.
        ''' </summary>
        Private Shared DefaultDataCultureInfoLoaded As Boolean = False
        Friend Shared Property DefaultDataCultureInfo As System.Globalization.CultureInfo
            Get
                If Not DefaultDataCultureInfoLoaded Then
                    DefaultDataCultureInfoLoaded = True
                    Dim lang As String = AppReg.DbRegistry.DataLanguage
                        
                    ' An empty registry value falls back to en-US. "No translation" leaves the
                    ' default as Nothing. Any other text is parsed as a culture name, and an
                    ' unrecognised name is swallowed, also leaving Nothing.
                    If String.IsNullOrEmpty(lang) Then
                        Try
                            ' Set en-US culture as default
                            _DefaultDataCultureInfo =New System.Globalization.CultureInfo("En-US")
                        Catch ex As System.Globalization.CultureNotFoundException
                        End Try
                    ElseIf Not String.Equals(lang, "No translation", StringComparison.Ordinal) Then
                        Try
                            ' Set saved culture as default
                            _DefaultDataCultureInfo =New System.Globalization.CultureInfo(lang)
                        Catch ex As System.Globalization.CultureNotFoundException
                        End Try
                    End If
                End If
                    
                Return _DefaultDataCultureInfo
            End Get
            
            Set(Value As System.Globalization.CultureInfo)
                _DefaultDataCultureInfo=Value
                ' Persists the culture name, e.g. "fr-FR", or "No translation" for Nothing, so the
                ' getter's parsing in a later session reproduces the same value.
                AppReg.DbRegistry.DataLanguage = If(_DefaultDataCultureInfo Is Nothing , "No translation" , _DefaultDataCultureInfo.Name)
            End Set
        End Property
 
        Private _IsDefaultDataLanguage As Boolean = True
        Friend Property IsDefaultDataLanguage As Boolean
            Get
                Return _IsDefaultDataLanguage
            End Get
            Set(ByVal value As Boolean)
                ' Freezes the current shared default into the per-workbook value so
                ' DataCultureInfo keeps returning the same culture after the switch. Setting True
                ' keeps _DataCultureInfo, but a later switch back to False overwrites it again
                ' with the default.
                If _IsDefaultDataLanguage AndAlso Not value Then
                    ' the default language has become not default, so store that value
                    _DataCultureInfo = DefaultDataCultureInfo
                End If
                _IsDefaultDataLanguage = value
                SaveWorkbookOptions
            End Set
        End Property

        Private _DataCultureInfo As System.Globalization.CultureInfo 
        Friend Property DataCultureInfo As System.Globalization.CultureInfo
            Get
                ' Example: with the default set to en-US and this flag True, the getter returns
                ' en-US even if _DataCultureInfo holds fr-FR.
                If _IsDefaultDataLanguage Then
                    Return DefaultDataCultureInfo
                
                Else
                    Return _DataCultureInfo
                End If
            End Get
            
            Set(Value As System.Globalization.CultureInfo)
                _DataCultureInfo = Value
                ' Assigning any value, including Nothing, turns off the default. Nothing then
                ' means no translation for this workbook.
                _IsDefaultDataLanguage = False
                SaveWorkbookOptions
            End Set
        End Property

        Friend ReadOnly Property DataLanguage As String
            Get
                ' Reduces the culture to its two-letter code, e.g. en-US gives "en". It returns an
                ' empty string when no culture applies.
                Return If(DataCultureInfo Is Nothing, String.Empty, DataCultureInfo.TwoLetterISOLanguageName)
            End Get
        End Property

        Private Sub LoadWorkbookOptions
            Dim lang As String = Nothing
            DbSaver.LoadWorkbookOptions(Workbook, lang)
          
            ' Starts from "not default, no culture", so an unrecognised culture name below ends in
            ' the same state as "No translation".
            _DataCultureInfo = Nothing
            _IsDefaultDataLanguage = False

            If lang = "No translation" Then
                ' Pas de traduction
            ElseIf Not String.IsNullOrEmpty(lang) Then
                ' Langue autre que la langue par défaut
                Try
                    _DataCultureInfo = new System.Globalization.CultureInfo(lang)
                Catch ex As System.Globalization.CultureNotFoundException
                End Try
            Else
                ' Langue par défaut
                _IsDefaultDataLanguage = True
            End If
        End Sub

        Friend Sub SaveWorkbookOptions
            ' Uses the same encoding that LoadWorkbookOptions parses: Nothing for the default, "No
            ' translation" for an explicit absence, otherwise the culture name, e.g. "fr-FR".
            Dim newVal As String = If( IsDefaultDataLanguage, Nothing , If(DataCultureInfo Is Nothing , "No translation" , DataCultureInfo.Name))
            Dim defVal As String = Nothing
            
            ' Only save if it has changed
            DbSaver.LoadWorkbookOptions(Workbook, defVal)
            ' Re-reads the stored value and compares ignoring case, so the workbook options are
            ' written only when the encoded value actually differs. Nothing equals Nothing, so
            ' staying on the default never writes.
            If Not String.Equals(newVal, defVal, System.StringComparison.OrdinalIgnoreCase) Then
                DbSaver.SaveWorkbookOptions(Workbook, newVal)
            End If
        End Sub

        Private _TaskPanesLoaded As Boolean
        Friend Property TaskPanesLoaded As Boolean
            Get
                Return _TaskPanesLoaded
            End Get
            Set (Value As Boolean)
                _TaskPanesLoaded = Value
            End Set
        End Property

        Private _HasTaskPaneChanges As Boolean
        Friend Property HasTaskPaneChanges As Boolean
            Get
                Return _HasTaskPaneChanges
            End Get
            Set (Value As Boolean)
                _HasTaskPaneChanges = Value
            End Set
        End Property
        
        ''' <summary>
        ''' The keys use CurrentCultureIgnoreCase here, so "Sheet1" and "SHEET1" share one entry.
        ''' The query, parameter and named-range dictionaries further down use OrdinalIgnoreCase
        ''' instead.
        ''' </summary>
        Private ReadOnly _TaskParts As New Dictionary(Of String, TaskPartInfo)(StringComparer.CurrentCultureIgnoreCase)
        Friend ReadOnly Property TaskParts As IDictionary(Of String, TaskPartInfo)
            Get
                Return _TaskParts
            End Get
        End Property

        ''' <summary>
        ''' Each outer key maps to a SortedList keyed by string, which keeps the DbObjectInfo
        ''' entries ordered by the list's default string comparer.
        ''' </summary>
        Private ReadOnly _DbQueryLists As New Dictionary(Of String, SortedList(Of String, DbObjectInfo))(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Property DbQueryLists As IDictionary(Of String, SortedList(Of String, DbObjectInfo))
            Get
                Return _DbQueryLists
            End Get
        End Property
        
        ''' <summary>
        ''' Set independently of DbListObjects; nothing in this class keeps the flag and the
        ''' dictionary in step.
        ''' </summary>
        Private _DbListObjectsLoaded As Boolean = False
        Friend Property DbListObjectsLoaded As Boolean
            Get
                Return _DbListObjectsLoaded
            End Get
            Set (value As Boolean)
                _DbListObjectsLoaded = value
            End Set
        End Property
        
        Private _DbListObjects As New Dictionary(Of String, DbListObject)(StringComparer.CurrentCultureIgnoreCase)
        Friend ReadOnly Property DbListObjects As IDictionary(Of String, DbListObject)
            Get
                Return _DbListObjects
            End Get
        End Property

        Private _DefaultListObjects As New Dictionary (Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        Friend ReadOnly Property DefaultListObjects As IDictionary (Of String, String)
            Get
                Return _DefaultListObjects
            End Get
        End Property

        Private _ListObjectCounts As New Dictionary (Of String, Integer)(StringComparer.CurrentCultureIgnoreCase)
        Friend ReadOnly Property ListObjectCounts As IDictionary (Of String, Integer)
            Get
                Return _ListObjectCounts
            End Get
        End Property


        Private _ParameterHasValueNames As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Property ParameterHasValueNames As IDictionary(Of String, Boolean)
            Get
                Return _ParameterHasValueNames
            End Get
        End Property
        ''' <summary>
        ''' Each key maps to an ordered list of name/value pairs rather than a dictionary, so
        ''' duplicate names and insertion order are preserved.
        ''' </summary>
        Private _ParameterValues As New Dictionary(Of String, IList(Of KeyValuePair(Of string, object )))(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Property ParameterValues As IDictionary(Of String, IList(Of KeyValuePair(Of string, object)))
            Get
                Return _ParameterValues
            End Get
        End Property
        Private _ParameterDefaultValues As New Dictionary(Of String, object)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Property ParameterDefaultValues As IDictionary(Of String, object)
            Get
                Return _ParameterDefaultValues
            End Get
        End Property
        
        ''' <summary>
        ''' Plain field with no accessor; it is not derived from NamedCells or NamedRanges here.
        ''' </summary>
        Friend NamedCellsCount As Integer
        
        ''' <summary>
        ''' Two-level lookup ending in a list of strings. Only the outer dictionary's comparer is
        ''' fixed here; the inner dictionaries use whatever comparer their creator supplies.
        ''' </summary>
        Private _NamedRanges As New Dictionary(Of String, IDictionary(Of String, IList(Of String)))(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Property NamedRanges As IDictionary(Of String, IDictionary(Of String, IList(Of String)))
            Get
                Return _NamedRanges
            End Get
        End Property
        
        ''' <summary>
        ''' Each key maps to a set, so adding the same string twice under one key keeps a single
        ''' entry.
        ''' </summary>
        Private _NamedCells As New Dictionary(Of String, ISet(Of String))(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Property NamedCells As IDictionary(Of String, ISet(Of String))
            Get
                Return _NamedCells
            End Get
        End Property
    End class
    
End Namespace
