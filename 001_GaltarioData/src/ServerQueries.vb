Namespace Galtario.Data
    ''' <summary>
    ''' This class derives from the resource class that holds the query texts and adds no members of
    ''' its own.
    ''' </summary>
    Friend Class ServerQueries
        Inherits My.Resources.ServerQueries

        ''' <summary>
        ''' Being Friend, only code in this assembly can create it.
        ''' </summary>
        Friend Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Queries for Sql Server 2000, redefining only the queries that differ
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class DbServerQueriesSqlServer2000
        Inherits DbServerQueriesSqlServer

        ''' <summary>
        ''' SQL Server 2000 reuses every DbServerQueriesSqlServer text except the ones overridden
        ''' here. Only Overridable members there can be replaced, so a query that must differ has to
        ''' be made Overridable in the base first.
        ''' </summary>
        Public Overrides Function GetDatabases() As String
            ' Direct calls and calls through IDbServerQueries both reach this text on a
            ' DbServerQueriesSqlServer2000 instance. The interface is mapped to the base
            ' Overridable member, and virtual dispatch then runs this override, so no Implements
            ' clause is needed here.
            Return My.Resources.ServerQueries.Sql2000GetDatabases
        End Function

        ''' <summary>
        ''' Field queries are overridden together with their Translated counterparts, so a plain and
        ''' a translated text never come from different sets.
        ''' </summary>
        Public Overrides Function GetFields() As String
            ' Traced case: an IDbServerQueries variable holding a DbServerQueriesSqlServer2000
            ' returns Sql2000GetFields from GetFields. The same variable returns SqlGetFieldValues
            ' from GetFieldValues, because only GetFields has an override in this class.
            Return My.Resources.ServerQueries.Sql2000GetFields
        End Function

        ''' <summary>
        ''' Each override in this class reads the resource named after the base member's Sql
        ''' resource, with Sql replaced by Sql2000. For example, SqlGetFieldsTranslated becomes
        ''' Sql2000GetFieldsTranslated; every override here keeps that naming.
        ''' </summary>
        Public Overrides Function GetFieldsTranslated() As String
            ' If this override alone were dropped, GetFieldsTranslated would return
            ' SqlGetFieldsTranslated while GetFields on the same instance still returned
            ' Sql2000GetFields.
            Return My.Resources.ServerQueries.Sql2000GetFieldsTranslated
        End Function

        ''' <summary>
        ''' Both the 20 and the 50 variants are replaced; neither falls back to the general text.
        ''' </summary>
        Public Overrides Function GetFieldsWithValuesQuery20() As String
            ' No member in these classes holds state. The resource property is read again on each
            ' call, so a change to the stored text takes effect without touching this code.
            Return My.Resources.ServerQueries.Sql2000GetFieldsWithValuesQuery20
        End Function

        ''' <summary>
        ''' This pairs with GetFieldsWithValuesQuery20 above. The translated 20 form gets its own
        ''' Sql2000 resource rather than being derived from the plain text.
        ''' </summary>
        Public Overrides Function GetFieldsWithValuesQueryTranslated20() As String
            ' The text is returned exactly as stored; nothing in this class edits, joins or checks
            ' it.
            Return My.Resources.ServerQueries.Sql2000GetFieldsWithValuesQueryTranslated20
        End Function

        ''' <summary>
        ''' The 50 forms mirror the 20 forms above: one plain override and one translated override,
        ''' each reading its own resource.
        ''' </summary>
        Public Overrides Function GetFieldsWithValuesQuery50() As String
            Return My.Resources.ServerQueries.Sql2000GetFieldsWithValuesQuery50
        End Function

        ''' <summary>
        ''' Without this override, a 2000 instance would return
        ''' SqlGetFieldsWithValuesQueryTranslated50 alongside the Sql2000 plain 50 text above.
        ''' </summary>
        Public Overrides Function GetFieldsWithValuesQueryTranslated50() As String
            Return My.Resources.ServerQueries.Sql2000GetFieldsWithValuesQueryTranslated50
        End Function

        ''' <summary>
        ''' Object lists and their WHERE parts are replaced as a set too, in both the default and
        ''' the user forms.
        ''' </summary>
        Public Overrides Function GetObjectsDefault() As String
            ' Checked member by member, every Overridable member of DbServerQueriesSqlServer has
            ' an override in this class. A DbServerQueriesSqlServer2000 therefore differs from its
            ' base in all of those members and in none of the others.
            Return My.Resources.ServerQueries.Sql2000GetObjectsDefault
        End Function

        ''' <summary>
        ''' The translated default list is read from its own Sql2000 resource, so it never depends
        ''' on the plain default list above.
        ''' </summary>
        Public Overrides Function GetObjectsDefaultTranslated() As String
            Return My.Resources.ServerQueries.Sql2000GetObjectsDefaultTranslated
        End Function

        ''' <summary>
        ''' The list texts and the WHERE texts are all overridden here. Any list text and any WHERE
        ''' text taken from this instance therefore both come from the Sql2000 resources.
        ''' </summary>
        Public Overrides Function GetObjectsWhereDefault() As String
            Return My.Resources.ServerQueries.Sql2000GetObjectsWhereDefault
        End Function

        ''' <summary>
        ''' This completes the default group: plain list, translated list, plain WHERE and
        ''' translated WHERE, four members in all.
        ''' </summary>
        Public Overrides Function GetObjectsWhereDefaultTranslated() As String
            Return My.Resources.ServerQueries.Sql2000GetObjectsWhereDefaultTranslated
        End Function

        ''' <summary>
        ''' The User members come in 20 and 50 forms, each with a plain and a translated variant.
        ''' That gives four list members and four WHERE members, and all eight are overridden below.
        ''' </summary>
        Public Overrides Function GetObjectsUser20() As String
            Return My.Resources.ServerQueries.Sql2000GetObjectsUser20
        End Function

        ''' <summary>
        ''' This is the translated partner of GetObjectsUser20 and is read from the matching Sql2000
        ''' resource.
        ''' </summary>
        Public Overrides Function GetObjectsUserTranslated20() As String
            Return My.Resources.ServerQueries.Sql2000GetObjectsUserTranslated20
        End Function

        ''' <summary>
        ''' The 50 user list has its own Sql2000 text; it does not reuse the 20 text.
        ''' </summary>
        Public Overrides Function GetObjectsUser50() As String
            Return My.Resources.ServerQueries.Sql2000GetObjectsUser50
        End Function

        ''' <summary>
        ''' This is the translated 50 user list, paired with GetObjectsUser50 just above.
        ''' </summary>
        Public Overrides Function GetObjectsUserTranslated50() As String
            Return My.Resources.ServerQueries.Sql2000GetObjectsUserTranslated50
        End Function

        ''' <summary>
        ''' The user WHERE members follow the same 20/50 and plain/translated split as the user
        ''' lists.
        ''' </summary>
        Public Overrides Function GetObjectsWhereUser20() As String
            Return My.Resources.ServerQueries.Sql2000GetObjectsWhereUser20
        End Function

        ''' <summary>
        ''' This is the translated partner of GetObjectsWhereUser20.
        ''' </summary>
        Public Overrides Function GetObjectsWhereUserTranslated20() As String
            Return My.Resources.ServerQueries.Sql2000GetObjectsWhereUserTranslated20
        End Function

        ''' <summary>
        ''' This 50 WHERE text pairs with the GetObjectsUser50 list on this class.
        ''' </summary>
        Public Overrides Function GetObjectsWhereUser50() As String
            Return My.Resources.ServerQueries.Sql2000GetObjectsWhereUser50
        End Function

        ''' <summary>
        ''' This is the last Overridable member of the base. Its override completes the set, so no
        ''' base Sql object text is reached from a 2000 instance.
        ''' </summary>
        Public Overrides Function GetObjectsWhereUserTranslated50() As String
            Return My.Resources.ServerQueries.Sql2000GetObjectsWhereUserTranslated50
        End Function

    End Class

    ''' <summary>
    ''' Common queries in Sql Server
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class DbServerQueriesSqlServer
        Implements IDbServerQueries

        ''' <summary>
        ''' This text is shared by SQL Server and SQL Server 2000. It is not Overridable, so the
        ''' 2000 class cannot replace it.
        ''' </summary>
        Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
            ' A member without Overridable, such as this one, receives the interface call
            ' directly. A Shadows member of the same name in DbServerQueriesSqlServer2000 would
            ' change only calls made through that class type, never calls made through
            ' IDbServerQueries.
            Return My.Resources.ServerQueries.SqlGetDatabaseName
        End Function

        ''' <summary>
        ''' SQL Server 2000 replaces the Overridable members. Keep them Overridable while an
        ''' override exists, or the derived class fails to compile.
        ''' </summary>
        Public Overridable Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
            ' This text serves instances of this class itself; for a DbServerQueriesSqlServer2000
            ' the override runs instead.
            Return My.Resources.ServerQueries.SqlGetDatabases
        End Function

        ''' <summary>
        ''' The field and field-with-values texts below are the ones the 2000 class replaces. A
        ''' DbServerQueriesSqlServer2000 never reaches these Sql resources.
        ''' </summary>
        Public Overridable Function GetFields() As String Implements IDbServerQueries.GetFields
            Return My.Resources.ServerQueries.SqlGetFields
        End Function

        ''' <summary>
        ''' This is the translated partner of GetFields, overridden together with it in the 2000
        ''' class.
        ''' </summary>
        Public Overridable Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
            Return My.Resources.ServerQueries.SqlGetFieldsTranslated
        End Function

        ''' <summary>
        ''' The suffixes 20 and 50 exist for field, object and parameter texts, while handler texts
        ''' also have a 30 form. The interface has no 30 member for the others, so only handlers
        ''' need a third branch.
        ''' </summary>
        Public Overridable Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
            Return My.Resources.ServerQueries.SqlGetFieldsWithValuesQuery20
        End Function

        ''' <summary>
        ''' This is the translated 20 form, read from its own Sql resource.
        ''' </summary>
        Public Overridable Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
            Return My.Resources.ServerQueries.SqlGetFieldsWithValuesQueryTranslated20
        End Function

        ''' <summary>
        ''' The 50 form has its own resource; nothing falls back from 50 to 20.
        ''' </summary>
        Public Overridable Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
            Return My.Resources.ServerQueries.SqlGetFieldsWithValuesQuery50
        End Function

        ''' <summary>
        ''' This is the translated 50 form, the last of the four field-with-values members.
        ''' </summary>
        Public Overridable Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
            Return My.Resources.ServerQueries.SqlGetFieldsWithValuesQueryTranslated50
        End Function

        ''' <summary>
        ''' This is not Overridable, so SQL Server 2000 uses the same text.
        ''' </summary>
        Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
            ' Field values come from SqlGetFieldValues on both SQL Server classes, while the field
            ' lists themselves differ between the two.
            Return My.Resources.ServerQueries.SqlGetFieldValues
        End Function

        ''' <summary>
        ''' The handler, parameter, format and translation queries that follow are not Overridable,
        ''' so both SQL Server classes return the same text.
        ''' </summary>
        Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
            ' This class supplies all three handler forms, 20, 30 and 50, each with a translated
            ' partner. Among these classes, only DbServerQueriesSqlServerCE returns Nothing for
            ' the 20 pair.
            Return My.Resources.ServerQueries.SqlGetHandlers20
        End Function

        Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
            ' The 30 form exists only for handlers and is read from SqlGetHandlers30.
            Return My.Resources.ServerQueries.SqlGetHandlers30
        End Function

        Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
            ' This is the 50 handler text, shared unchanged with the 2000 class.
            Return My.Resources.ServerQueries.SqlGetHandlers50
        End Function

        Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
            ' Translated handler members mirror the plain ones one to one, from 20 through 50.
            Return My.Resources.ServerQueries.SqlGetHandlersTranslated20
        End Function

        Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
            ' This is the translated 30 handler text.
            Return My.Resources.ServerQueries.SqlGetHandlersTranslated30
        End Function

        Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
            ' This is the translated 50 handler text, the last of the six handler members.
            Return My.Resources.ServerQueries.SqlGetHandlersTranslated50
        End Function

        ''' <summary>
        ''' GetObjectFormat and GetObjectFormatList read two separate resources. Like
        ''' SaveObjectFormat and GetQueryForObjectFormatUpdate further down, they are shared
        ''' unchanged with the 2000 class.
        ''' </summary>
        Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
            Return My.Resources.ServerQueries.SqlGetObjectFormat
        End Function

        Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
            Return My.Resources.ServerQueries.SqlGetObjectFormatList
        End Function

        ''' <summary>
        ''' The twelve object members from here through GetObjectsWhereUserTranslated50 are all
        ''' Overridable, unlike the parameter members after them.
        ''' </summary>
        Public Overridable Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
            Return My.Resources.ServerQueries.SqlGetObjectsDefault
        End Function

        Public Overridable Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
            Return My.Resources.ServerQueries.SqlGetObjectsDefaultTranslated
        End Function

        ''' <summary>
        ''' These user list texts apply only to this class itself; the 2000 class replaces every one
        ''' of them.
        ''' </summary>
        Public Overridable Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
            Return My.Resources.ServerQueries.SqlGetObjectsUser20
        End Function

        Public Overridable Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
            Return My.Resources.ServerQueries.SqlGetObjectsUserTranslated20
        End Function

        Public Overridable Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
            Return My.Resources.ServerQueries.SqlGetObjectsUser50
        End Function

        Public Overridable Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
            Return My.Resources.ServerQueries.SqlGetObjectsUserTranslated50
        End Function

        ''' <summary>
        ''' The WHERE texts are stored apart from the list texts, so a list and its WHERE part can
        ''' be edited separately.
        ''' </summary>
        Public Overridable Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
            Return My.Resources.ServerQueries.SqlGetObjectsWhereDefault
        End Function

        Public Overridable Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
            Return My.Resources.ServerQueries.SqlGetObjectsWhereDefaultTranslated
        End Function

        Public Overridable Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
            Return My.Resources.ServerQueries.SqlGetObjectsWhereUser20
        End Function

        ''' <summary>
        ''' This is the translated 20 user WHERE text, replaced in the 2000 class like its plain
        ''' partner.
        ''' </summary>
        Public Overridable Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
            Return My.Resources.ServerQueries.SqlGetObjectsWhereUserTranslated20
        End Function

        Public Overridable Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
            Return My.Resources.ServerQueries.SqlGetObjectsWhereUser50
        End Function

        ''' <summary>
        ''' This is the last Overridable member; the parameter members that follow are plain
        ''' Functions.
        ''' </summary>
        Public Overridable Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
            Return My.Resources.ServerQueries.SqlGetObjectsWhereUserTranslated50
        End Function

        ''' <summary>
        ''' The parameter members mirror the field members: a plain list, a translated list and
        ''' with-values texts in 20 and 50 forms, six members in all.
        ''' </summary>
        Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
            Return My.Resources.ServerQueries.SqlGetParameters
        End Function

        Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
            Return My.Resources.ServerQueries.SqlGetParametersTranslated
        End Function

        ''' <summary>
        ''' The with-values parameter texts pair by suffix with the field-with-values texts above,
        ''' but only the field ones can be overridden.
        ''' </summary>
        Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
            Return My.Resources.ServerQueries.SqlGetParametersWithValuesQuery20
        End Function

        Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
            Return My.Resources.ServerQueries.SqlGetParametersWithValuesQueryTranslated20
        End Function

        Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
            Return My.Resources.ServerQueries.SqlGetParametersWithValuesQuery50
        End Function

        Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
            Return My.Resources.ServerQueries.SqlGetParametersWithValuesQueryTranslated50
        End Function

        ''' <summary>
        ''' The interface has only a translated form of procedure fields. No plain procedure-fields
        ''' member exists for this class to implement.
        ''' </summary>
        Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
            Return My.Resources.ServerQueries.SqlGetProcedureFieldsTranslated
        End Function

        ''' <summary>
        ''' Each GetQueryFor member maps one to one onto the SqlGetQueryFor resource with the same
        ''' suffix; nothing is chosen at run time.
        ''' </summary>
        Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
            Return My.Resources.ServerQueries.SqlGetQueryForColumnTranslation
        End Function

        Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
            Return My.Resources.ServerQueries.SqlGetQueryForEventHandlers
        End Function

        Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
            Return My.Resources.ServerQueries.SqlGetQueryForObjectFormats
        End Function

        ''' <summary>
        ''' The format update text, the format reads above and SaveObjectFormat below are all
        ''' separate resources. Changing one leaves the others as they are.
        ''' </summary>
        Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
            Return My.Resources.ServerQueries.SqlGetQueryForObjectFormatUpdate
        End Function

        Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
            Return My.Resources.ServerQueries.SqlGetQueryForObjectTranslation
        End Function

        Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
            Return My.Resources.ServerQueries.SqlGetQueryForParameterValues
        End Function

        ''' <summary>
        ''' The query list comes in a plain and a translated form, like most lists here.
        ''' </summary>
        Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
            Return My.Resources.ServerQueries.SqlGetQueryForQueryList
        End Function

        Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
            Return My.Resources.ServerQueries.SqlGetQueryForQueryListTranslated
        End Function

        ''' <summary>
        ''' This member returns a real text here, while DbServerQueriesSqlServerCE returns Nothing
        ''' for it. Callers through IDbServerQueries can therefore see both outcomes.
        ''' </summary>
        Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
            Return My.Resources.ServerQueries.SqlGetSchemasCanCreateTable
        End Function

        ''' <summary>
        ''' This is the only member named Save, and it is shared unchanged with the 2000 class.
        ''' </summary>
        Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
            Return My.Resources.ServerQueries.SqlSaveObjectFormat
        End Function

        ''' <summary>
        ''' Returning Nothing means this server has no such query, so code using IDbServerQueries
        ''' must allow for it.
        ''' </summary>
        Public Function GetParamList() As String Implements IDbServerQueries.GetParamList
            ' The 2000 class inherits this member unchanged, so it returns Nothing as well.
            Return Nothing 'No support in Sql Server
        End Function
    End Class

    ''' <summary>
    ''' Queries for Sql Server Compact
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class DbServerQueriesSqlServerCE
        Implements IDbServerQueries

        ''' <summary>
        ''' This class implements IDbServerQueries directly instead of deriving from
        ''' DbServerQueriesSqlServer, so no text falls back to the SQL Server set. Every member maps
        ''' to an SqlCe resource or returns Nothing.
        ''' </summary>
        Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
            ' Resources for this class use the SqlCe prefix with the member suffix kept, so
            ' SqlGetDatabaseName on SQL Server corresponds to SqlCeGetDatabaseName here.
            Return My.Resources.ServerQueries.SqlCeGetDatabaseName
        End Function

        ''' <summary>
        ''' Nothing marks a query this server lacks. GetHandlers20, GetHandlersTranslated20,
        ''' GetSchemasCanCreateTable and GetParamList return it the same way.
        ''' </summary>
        Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
            ' Traced case: GetDatabases returns SqlGetDatabases on a DbServerQueriesSqlServer,
            ' Sql2000GetDatabases on a DbServerQueriesSqlServer2000, and Nothing here. Of the
            ' three, only this class yields Nothing for this member.
            Return Nothing 'No support in SqlCe
        End Function

        Public Function GetFields() As String Implements IDbServerQueries.GetFields
            ' Each field member reads its own SqlCe resource. None of them returns Nothing, unlike
            ' GetDatabases just above.
            Return My.Resources.ServerQueries.SqlCeGetFields
        End Function

        Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
            Return My.Resources.ServerQueries.SqlCeGetFieldsTranslated
        End Function

        ''' <summary>
        ''' The with-values field texts keep the 20 and 50 split used by the SQL Server classes.
        ''' </summary>
        Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
            Return My.Resources.ServerQueries.SqlCeGetFieldsWithValuesQuery20
        End Function

        Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
            Return My.Resources.ServerQueries.SqlCeGetFieldsWithValuesQueryTranslated20
        End Function

        Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
            Return My.Resources.ServerQueries.SqlCeGetFieldsWithValuesQuery50
        End Function

        Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
            Return My.Resources.ServerQueries.SqlCeGetFieldsWithValuesQueryTranslated50
        End Function

        ''' <summary>
        ''' Field values have a single SqlCe text, with no 20 or 50 form.
        ''' </summary>
        Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
            Return My.Resources.ServerQueries.SqlCeGetFieldValues
        End Function

        ''' <summary>
        ''' Only the 20 handler queries are absent here; the 30 and 50 ones exist below.
        ''' </summary>
        Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
            ' A caller asking for the 20 form gets a text from DbServerQueriesSqlServer but
            ' Nothing here. Switching from that server class to this one turns a 20 result into
            ' Nothing.
            Return Nothing 'Not present
        End Function

        Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
            ' This is the first handler text this class provides, read from SqlCeGetHandlers30.
            Return My.Resources.ServerQueries.SqlCeGetHandlers30
        End Function

        Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
            Return My.Resources.ServerQueries.SqlCeGetHandlers50
        End Function

        ''' <summary>
        ''' This returns Nothing like GetHandlers20, so the plain and translated forms stay aligned.
        ''' </summary>
        Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
            Return Nothing 'Not present
        End Function

        Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
            ' The translated 30 and 50 handler texts exist here, matching the plain 30 and 50
            ' members above.
            Return My.Resources.ServerQueries.SqlCeGetHandlersTranslated30
        End Function

        Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
            Return My.Resources.ServerQueries.SqlCeGetHandlersTranslated50
        End Function

        ''' <summary>
        ''' The object format members read SqlCe resources one to one, with no Nothing among them.
        ''' </summary>
        Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
            Return My.Resources.ServerQueries.SqlCeGetObjectFormat
        End Function

        Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
            Return My.Resources.ServerQueries.SqlCeGetObjectFormatList
        End Function

        ''' <summary>
        ''' The object members here are plain Functions, not Overridable. A class deriving from this
        ''' one could not replace them by override.
        ''' </summary>
        Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
            Return My.Resources.ServerQueries.SqlCeGetObjectsDefault
        End Function

        Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
            Return My.Resources.ServerQueries.SqlCeGetObjectsDefaultTranslated
        End Function

        ''' <summary>
        ''' The user lists keep the 20/50 and plain/translated split, four members in all.
        ''' </summary>
        Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
            Return My.Resources.ServerQueries.SqlCeGetObjectsUser20
        End Function

        Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
            Return My.Resources.ServerQueries.SqlCeGetObjectsUserTranslated20
        End Function

        Public Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
            Return My.Resources.ServerQueries.SqlCeGetObjectsUser50
        End Function

        Public Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
            Return My.Resources.ServerQueries.SqlCeGetObjectsUserTranslated50
        End Function

        ''' <summary>
        ''' The WHERE texts are stored apart from the list texts here too.
        ''' </summary>
        Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
            Return My.Resources.ServerQueries.SqlCeGetObjectsWhereDefault
        End Function

        Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
            Return My.Resources.ServerQueries.SqlCeGetObjectsWhereDefaultTranslated
        End Function

        Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
            Return My.Resources.ServerQueries.SqlCeGetObjectsWhereUser20
        End Function

        Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
            Return My.Resources.ServerQueries.SqlCeGetObjectsWhereUserTranslated20
        End Function

        Public Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
            Return My.Resources.ServerQueries.SqlCeGetObjectsWhereUser50
        End Function

        Public Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
            Return My.Resources.ServerQueries.SqlCeGetObjectsWhereUserTranslated50
        End Function

        ''' <summary>
        ''' The parameter members all return SqlCe texts, so only GetParamList among the
        ''' parameter-related members is Nothing.
        ''' </summary>
        Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
            Return My.Resources.ServerQueries.SqlCeGetParameters
        End Function

        Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
            Return My.Resources.ServerQueries.SqlCeGetParametersTranslated
        End Function

        Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
            Return My.Resources.ServerQueries.SqlCeGetParametersWithValuesQuery20
        End Function

        Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
            Return My.Resources.ServerQueries.SqlCeGetParametersWithValuesQueryTranslated20
        End Function

        Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
            Return My.Resources.ServerQueries.SqlCeGetParametersWithValuesQuery50
        End Function

        Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
            Return My.Resources.ServerQueries.SqlCeGetParametersWithValuesQueryTranslated50
        End Function

        ''' <summary>
        ''' This is the translated procedure-fields text, the only procedure-fields member in the
        ''' interface.
        ''' </summary>
        Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
            Return My.Resources.ServerQueries.SqlCeGetProcedureFieldsTranslated
        End Function

        ''' <summary>
        ''' The GetQueryFor members map one to one onto SqlCe resources with the same suffix.
        ''' </summary>
        Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
            Return My.Resources.ServerQueries.SqlCeGetQueryForColumnTranslation
        End Function

        Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
            Return My.Resources.ServerQueries.SqlCeGetQueryForEventHandlers
        End Function

        Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
            Return My.Resources.ServerQueries.SqlCeGetQueryForObjectFormats
        End Function

        Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
            Return My.Resources.ServerQueries.SqlCeGetQueryForObjectFormatUpdate
        End Function

        Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
            Return My.Resources.ServerQueries.SqlCeGetQueryForObjectTranslation
        End Function

        Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
            Return My.Resources.ServerQueries.SqlCeGetQueryForParameterValues
        End Function

        Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
            Return My.Resources.ServerQueries.SqlCeGetQueryForQueryList
        End Function

        Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
            Return My.Resources.ServerQueries.SqlCeGetQueryForQueryListTranslated
        End Function

        ''' <summary>
        ''' DbServerQueriesSqlServer returns SqlGetSchemasCanCreateTable for this member, so among
        ''' the three classes only this one yields Nothing here.
        ''' </summary>
        Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
            Return Nothing 'No schemas in Sql Ce
        End Function

        ''' <summary>
        ''' The save text is read from SqlCeSaveObjectFormat, separate from the format update text
        ''' above.
        ''' </summary>
        Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
            Return My.Resources.ServerQueries.SqlCeSaveObjectFormat
        End Function

        Public Function GetParamList() As String Implements IDbServerQueries.GetParamList
            ' GetParamList returns Nothing on all three query classes (the 2000 class inherits
            ' it), so no class here yields a parameter list text.
            Return Nothing 'No list support in Sql Ce
        End Function
    End Class
End Namespace
