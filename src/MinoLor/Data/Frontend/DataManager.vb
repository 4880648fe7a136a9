' Manages a frontend Access database whose path is fixed at construction. It reads and writes
' option rows, copies report metadata and relinks the frontend's linked tables to a backend file.
' OleDb connections are opened and closed inside each method, while table links and backend schema
' changes go through DAO. UpdateVersion looks up the step for an old version in z_tblVersionen and
' runs that step's stored statements against the backend, then the frontend. It logs every outcome
' and finally stamps the new version into the backend. Option Compare Text makes this file's
' string = comparisons case-insensitive.
Option Compare Text

Imports System.Data.OleDb
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Access.Dao

Namespace Data.Frontend

    ''' <summary>
    ''' Interaktion mit dem Quararex Frontend.
    ''' Für Installation und Updates notwendig.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class DataManager
        Implements IDisposable

        ''' <summary>
        ''' Path of the frontend file, checked for existence once in the constructor. Every method
        ''' reuses it, both for OleDb connection strings and for DAO OpenDatabase.
        ''' </summary>
        Private _database As String

        Public Property LicenceKey As String
            Get
                ' This reads the "Licence" row of z_tblOptions_quararex and returns Nothing when
                ' that row does not exist.
                Return GetOptionQuararex("Licence")
            End Get
            Set(value As String)
                ' SetOptionQuararex only issues an UPDATE, so the value is stored only if a
                ' "Licence" row already exists. No row is created here.
                SetOptionQuararex("Licence", value)
            End Set
        End Property

        ''' <summary>
        ''' Konstruktor.
        ''' </summary>
        ''' <param name="frontendDatabase">Das komplette Frontend, also die Company Datenbank, nicht das Anaable_Frontend.accdr.</param>
        ''' <remarks></remarks>
        Public Sub New(frontendDatabase As String)
            ' Existence is checked only here. A file removed later surfaces as an open error in
            ' whichever method runs next.
            If Not My.Computer.FileSystem.FileExists(frontendDatabase) Then
                Throw New ArgumentException("The database file " & frontendDatabase & " doesn't exist.", "frontendDatabase")
            End If
            _database = frontendDatabase
        End Sub

        ''' <summary>
        ''' Returns the Optionvalue of the first row whose Optionname matches, converted with
        ''' ToString, or Nothing when no row matches.
        ''' </summary>
        Public Function GetOptionQuararex(optionName As String) As String
            Dim result As String = Nothing
            'OleDbConnection erstellen
            Using anabconn As New OleDbConnection(DataUtility.GetConnectionString(_database))
                'Verbindung öffnen
                anabconn.Open()
                'OleDbCommand Objekt erzeugt
                Dim cmd As New OleDbCommand
                Dim reader As OleDbDataReader

                'Verbindung dem OleDbCommand Objekt zuordnen
                cmd.Connection = anabconn
                'Queryanweisung dem OleDbCommand Objekt zuordnen
                'legt fest, welche Spalten geöffnet werden

                cmd.Parameters.Add(New OleDbParameter("OptionName", optionName))
                ' OleDb binds parameters by position, not by name, so the single Add above fills
                ' the one @OptionName placeholder.
                cmd.CommandText = "SELECT Optionvalue FROM z_tblOptions_quararex " _
                            & "WHERE Optionname = @OptionName"

                reader = cmd.ExecuteReader
                If reader.Read Then
                    ' A stored DBNull becomes an empty string through ToString, so callers cannot
                    ' tell a null value from an empty one. Only a missing row gives Nothing.
                    result = reader("Optionvalue").ToString
                End If
                reader.Close()

                'Verbindung Schließen
                anabconn.Close()
            End Using

            Return result
        End Function

        ''' <summary>
        ''' Updates every row whose Optionname matches; with no match the statement affects zero
        ''' rows and nothing is written.
        ''' </summary>
        Public Sub SetOptionQuararex(optionName As String, optionValue As String)
            'OleDbConnection erstellen
            Using anabconn As New OleDbConnection(DataUtility.GetConnectionString(_database))
                'Verbindung öffnen
                anabconn.Open()
                'OleDbCommand Objekt erzeugt
                Dim cmd As New OleDbCommand

                'Verbindung dem OleDbCommand Objekt zuordnen
                cmd.Connection = anabconn
                'Queryanweisung dem OleDbCommand Objekt zuordnen
                'legt fest, welche Spalten geöffnet werden
                cmd.Parameters.Add(New OleDbParameter("OptionValue", optionValue))
                ' OleDb binds by position, so OptionValue must be added before OptionName to match
                ' the order of the SET and WHERE placeholders.
                cmd.Parameters.Add(New OleDbParameter("OptionName", optionName))
                cmd.CommandText = "UPDATE z_tblOptions_quararex SET Optionvalue = @OptionValue " _
                            & "WHERE Optionname = @OptionName"
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()

                'Verbindung Schließen
                anabconn.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Returns True when z_tblVersionen in the frontend has a step whose AlteVersion equals the
        ''' backend's current version, which is exactly the lookup UpdateVersion starts with.
        ''' </summary>
        Public Function BackendUpdateIsAvailable(backendDb As String) As Boolean
            Dim result As Boolean = False

            'Verbindung erstellen
            Using dbConnection As New OleDbConnection(DataUtility.GetConnectionString(_database))
                'Command erstellen
                Using dbCommand As New OleDbCommand
                    'Verbindung öffnen
                    dbConnection.Open()
                    'Verbindung dem Command zuordnen
                    dbCommand.Connection = dbConnection
                    'db als Parameter
                    Dim strOldVersion As String = DataUtility.GetBackendVersion(backendDb)
                    ' No readable backend version means no step can match, so the query is
                    ' skipped. The Using blocks still dispose the connection on this early return.
                    If String.IsNullOrEmpty(strOldVersion) Then
                        Return False
                    End If

                    dbCommand.Parameters.Add(New OleDbParameter("OldVersion", strOldVersion))
                    dbCommand.CommandText = "SELECT * FROM z_tblVersionen WHERE AlteVersion = @OldVersion"
                    Dim reader As OleDbDataReader = dbCommand.ExecuteReader

                    ' Any matching row is enough; only existence is tested, not the target
                    ' version.
                    If reader.Read Then
                        result = True
                    Else
                        result = False
                    End If

                    reader.Close()

                    'Verbindung schließen
                    dbConnection.Close()
                End Using
            End Using

            Return result
        End Function

        ''' <summary>
        ''' Applies schema changes that are chosen by comparing the old version string with fixed
        ''' values. The comparisons are text-mode because of Option Compare Text.
        ''' </summary>
        Private Sub UpdateBackendProperties(backendDb As String, strOldVersion As String)
            If strOldVersion = "1.001" Then

            End If
            ' For a backend at "1.002", four attachment fields are appended to z_tblSetting_Layout
            ' through DAO. The OleDb statements in UpdateVersion do not create these fields.
            If strOldVersion = "1.002" Then
                'Für 1.03
                Dim dbs As Database = (New DBEngine).OpenDatabase(backendDb)
                ' DAO raises a COM error when a named table or field is missing. Either lookup
                ' here therefore stops the block before any field is appended.
                Dim dbt As TableDef = dbs.TableDefs("tblFolder")
                Dim fny As Field = dbt.Fields("dtDescription")
                dbt = Nothing

                dbt = dbs.TableDefs("z_tblSetting_Layout")
                ' Appending a field name that already exists raises an error, so this block
                ' succeeds only once per backend file.
                dbt.Fields.Append(dbt.CreateField("dtHeaderLogoLeft", DataTypeEnum.dbAttachment))
                dbt.Fields.Append(dbt.CreateField("dtHeaderLogoRight", DataTypeEnum.dbAttachment))
                dbt.Fields.Append(dbt.CreateField("dtFooterLogoLeft", DataTypeEnum.dbAttachment))
                dbt.Fields.Append(dbt.CreateField("dtFooterLogoRight", DataTypeEnum.dbAttachment))
                dbt = Nothing
                dbs.Close()
            End If
            If strOldVersion = "1.003" Then

            End If
            ' CDbl parses with the current culture's decimal separator.
            Dim version As Double = CDbl(strOldVersion)
        End Sub

        ''' <summary>
        ''' Runs three INSERT ... SELECT statements against the frontend. Each one copies rows from
        ''' a table with the suffix 1 into its counterpart, and only rows not already present are
        ''' copied. Calling it again therefore adds only what is still missing.
        ''' </summary>
        Public Sub UpdateReportData()
            Dim strSQL As String

            'Reported in die TEAR Tabelle kopieren, damit größtenteils alle Reports, die es jemals gab vorhanden sind.
            'Die Felder alle aufzählen, da ansonsten Fremdsprachen Autonumber hochzählen.
            strSQL = "INSERT INTO z_tblReport ( id, dtForm, dtName, dtClearName, dtDescription, dtFilter, dtPreview, dtOfficeTemplate, dtIsMSWordTemplate, " _
                   & "dtCreatePDFAndAddAsDocument, dtIsMSExcelTemplate, dtAddAsDocument, dtIsList, dtObjectType, dtPrintPicture, dtEditable, " _
                   & "dtFilePrefix, dtOption1, dtOption2, dtOption3, dtOption4, fiLanguage, dtShowHeaderLogoLeft, dtShowHeaderLogoRight, " _
                   & "dtShowFooterLogoLeft, dtShowFooterLogoRight ) SELECT z_tblReport1.id, z_tblReport1.dtForm, z_tblReport1.dtName, " _
                   & "z_tblReport1.dtClearName, z_tblReport1.dtDescription, z_tblReport1.dtFilter, z_tblReport1.dtPreview, " _
                   & "z_tblReport1.dtOfficeTemplate, z_tblReport1.dtIsMSWordTemplate, z_tblReport1.dtCreatePDFAndAddAsDocument, " _
                   & "z_tblReport1.dtIsMSExcelTemplate, z_tblReport1.dtAddAsDocument, z_tblReport1.dtIsList, z_tblReport1.dtObjectType, " _
                   & "z_tblReport1.dtPrintPicture, z_tblReport1.dtEditable, z_tblReport1.dtFilePrefix, z_tblReport1.dtOption1, z_tblReport1.dtOption2, " _
                   & "z_tblReport1.dtOption3, z_tblReport1.dtOption4, z_tblReport1.fiLanguage, z_tblReport1.dtShowHeaderLogoLeft, z_tblReport1.dtShowHeaderLogoRight, " _
                   & "z_tblReport1.dtShowFooterLogoLeft, z_tblReport1.dtShowFooterLogoRight " _
                   & "FROM z_tblReport1 " _
                   & "WHERE (((z_tblReport1.id) Not In (SELECT ID FROM z_tblReport)));"

            ' Report rows are matched on id. A report whose id already exists keeps its current
            ' values, even if the source row differs.
            DataUtility.ExecuteInsertUpdate(_database, strSQL)

            'Nur die 1000er ReportTyps nämlich die Inventory Queries
            strSQL = "INSERT INTO z_tblReportField ( fiReport, dtQueryName, dtFieldName ) " _
                   & "SELECT z_tblReportField1.fiReport, z_tblReportField1.dtQueryName, z_tblReportField1.dtFieldName " _
                   & "FROM z_tblReportField1 " _
                   & "WHERE (((z_tblReportField1.fiReport)<1000 And (z_tblReportField1.fiReport) Not In (SELECT fiReport FROM z_tblReportField)));"

            ' Only fiReport values below 1000 are copied. A report is skipped as a whole once it
            ' has any row in z_tblReportField, so missing single fields of such a report are not
            ' filled in.
            DataUtility.ExecuteInsertUpdate(_database, strSQL)

            'Pfade aktualisieren.
            'SQL um die Anwender vorhandenen Berichtsvorlagen zu übernehmen.
            strSQL = "INSERT INTO z_tblPathToOfficeTemplate ( dtObject, dtPath, dtDescription, fiLanguage, fiUser, fiReport ) " _
                   & "SELECT z_tblPathToOfficeTemplate1.dtObject, " _
                   & "z_tblPathToOfficeTemplate1.dtPath, " _
                   & "z_tblPathToOfficeTemplate1.dtDescription, " _
                   & "z_tblPathToOfficeTemplate1.fiLanguage, " _
                   & "z_tblPathToOfficeTemplate1.fiUser, " _
                   & "z_tblPathToOfficeTemplate1.fiReport " _
                   & "FROM z_tblPathToOfficeTemplate1 " _
                   & "WHERE (z_tblPathToOfficeTemplate1.dtObject NOT IN (SELECT dtObject FROM z_tblPathToOfficeTemplate WHERE dtObject IS NOT NULL));"

            ' The IS NOT NULL filter in the subquery matters: under SQL null logic, NOT IN against
            ' a set containing a NULL is never true, and nothing would be copied. Source rows
            ' whose own dtObject is NULL are not copied either.
            DataUtility.ExecuteInsertUpdate(_database, strSQL)
        End Sub

        ''' <summary>
        ''' Der Quararex-Frontend Database Version aktualisieren.
        ''' </summary>
        ''' <param name="strOldVersion">Die aktuelle Frontend Version.</param>
        ''' <param name="backendDb">Die BE-Datenbank (von welcher?).</param>
        ''' <returns>Boolean.</returns>
        ''' <remarks>Je nachdem ob FE, BE oder GO sollte das bed von den projekten übergeben werden.</remarks>
        Public Function UpdateVersion(strOldVersion As String, backendDb As String) As Boolean
            ' Advances by exactly one step. Suppose z_tblVersionen has AlteVersion "1.002",
            ' NeueVersion "1.003" and ID 5. The call runs the z_tblVersionUpdates rows with
            ' VersionID 5 and ends by writing "1.003" to the backend. Callers must call again to
            ' go further.
            Dim strNewVersion As String
            Dim strSQL As String
            Dim OleDbSQL As String
            ' The frontend connection serves the version lookup, the DML statements and the log
            ' inserts. The backend connection serves only the DDL statements and the final version
            ' write.
            Dim anabconnFE As New OleDbConnection(DataUtility.GetConnectionString(_database))
            Dim anabconnBE As New OleDbConnection(DataUtility.GetConnectionString(backendDb))
            Dim cmdVersion As New OleDbCommand
            cmdVersion.Connection = anabconnFE

            'cmdFE_DML für DML (Daten migrieren, ändern, ...)
            Dim cmdFE_DML As New OleDbCommand
            cmdFE_DML.Connection = anabconnFE
            'Zum schreiben der Dateneinträge, wenn das Update nicht durchgeführt werden konnte.
            Dim cmdBE_Begleit As New OleDbCommand
            ' Despite its name, this log command runs on the frontend connection, so tblUpdateLog
            ' rows are written to the frontend file.
            cmdBE_Begleit.Connection = anabconnFE
            'cmdBE für DDL (Tabellen erstellen, löschen, ...)
            Dim cmdBE As New OleDbCommand
            ' The only command bound to the backend; the first pass and the final version write go
            ' through it.
            cmdBE.Connection = anabconnBE

            'DataReader Objekte erzeugen
            Dim readerVersion As OleDbDataReader = Nothing
            Dim readerUpdate As OleDbDataReader = Nothing

            Try
                'Alle Verbindungen öffnen
                anabconnFE.Open()
                anabconnBE.Open()

                'Daten aus z_tblVersionen anzeigen
                'OleDbConnection Objekt erzeugt
                cmdVersion.Parameters.Add(New OleDbParameter("OldVersion", strOldVersion))
                cmdVersion.CommandText = "SELECT * FROM z_tblVersionen WHERE AlteVersion = @OldVersion"
                ' A lookup on the frontend's own step table; the backend is not queried to find
                ' the step.
                readerVersion = cmdVersion.ExecuteReader
                'ID der AU als Parameter für die Updates weiter unten nötig.
                Dim intVersionUpdateID As Integer
                'Neue Version speichern aus der Tabelle
                If readerVersion.Read Then
                    strNewVersion = readerVersion("NeueVersion")
                    intVersionUpdateID = readerVersion("ID")
                Else
                    ' With no step for this version there is nothing to do, and True is returned.
                    ' The Finally block still closes both connections.
                    strNewVersion = strOldVersion
                    Return True
                End If
                'Reader/Parameter leeren und schließen
                readerVersion.Close()
                ' Cleared before reuse: OleDb binds by position, so a leftover OldVersion value
                ' would be bound to @VersionID.
                cmdVersion.Parameters.Clear()


                'Anwendung erstellen, welche DDL abarbeitet
                'Sortierung nach ReihenfolgeID wichtig
                OleDbSQL = "SELECT * FROM z_tblVersionUpdates WHERE VersionID = @VersionID AND DML= @DML " _
                           & "ORDER BY ReihenfolgeID"
                cmdVersion.CommandText = OleDbSQL
                cmdVersion.Parameters.Add(New OleDbParameter("VersionID", intVersionUpdateID))
                cmdVersion.Parameters.Add(New OleDbParameter("DML", OleDbType.Boolean) With {.Value = False})
                ' The reader stays open while the loop runs each statement and writes log rows on
                ' other commands.
                readerUpdate = cmdVersion.ExecuteReader
                ' When the step has no statements of this kind, the loop is skipped.
                If readerUpdate.HasRows Then
                    While readerUpdate.Read
                        ' The stored statement is executed verbatim as command text, with no
                        ' parameters.
                        strSQL = readerUpdate("SQLAnweisung")
                        cmdBE.Parameters.Clear()

                        'Die Befehle direkt ausführen.
                        cmdBE.CommandText = strSQL
                        'Try, ob es funktioniert hat und in die Log schreiben
                        Try
                            'Befehl ausführen.
                            cmdBE.ExecuteNonQuery()
                            'Bei Erfolgreichem Befehlsdurchlauf.
                            cmdBE_Begleit.Parameters.Clear()
                            ' One log row is written per statement, holding the old and new
                            ' version, the step ID, the order ID, the SQL text and the outcome.
                            cmdBE_Begleit.CommandText = "INSERT INTO tblUpdateLog ([DateTime], [OldVersion], [NewVersion], [VersionUpdateID], [SortID], [SQL], [Message]) VALUES (@DateTime, " _
                                                        & "@OldVersion, " _
                                                        & "@NewVersion, " _
                                                        & "@VersionUpdateID, " _
                                                        & "@SortID, " _
                                                        & "@SQL, " _
                                                        & "@Message)"
                            ' Now is local time, so the log timestamps follow the machine's clock
                            ' and zone.
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("DateTime", OleDbType.Date) With {.Value = Now})
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("OldVersion", strOldVersion))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("NewVersion", strNewVersion))
                            ' Bound by position, so this value fills the fourth placeholder
                            ' (@VersionUpdateID); the name passed here is not used for binding.
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("UpdateVersionID", intVersionUpdateID))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("SortID", readerUpdate("ReihenfolgeID")))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("SQL", strSQL))
                            ' Successful statements are logged with the message "ok"; failures
                            ' carry the exception text instead.
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("Message", "ok"))
                            cmdBE_Begleit.ExecuteNonQuery()

                        Catch ex As Exception
                            ' If this log insert itself throws, the exception leaves the loop and
                            ' reaches the outer Catch, which rethrows it and ends the update.
                            cmdBE_Begleit.Parameters.Clear()
                            cmdBE_Begleit.CommandText = "INSERT INTO tblUpdateLog ([DateTime], [OldVersion], [NewVersion], [VersionUpdateID], [SortID], [SQL], [Message]) VALUES (@DateTime, " _
                                                        & "@OldVersion, " _
                                                        & "@NewVersion, " _
                                                        & "@VersionUpdateID, " _
                                                        & "@SortID, " _
                                                        & "@SQL, " _
                                                        & "@Message)"
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("DateTime", OleDbType.Date) With {.Value = Now})
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("OldVersion", strOldVersion))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("NewVersion", strNewVersion))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("UpdateVersionID", intVersionUpdateID))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("SortID", readerUpdate("ReihenfolgeID")))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("SQL", strSQL))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("Message", "BE-Update Fehler: " & ex.Message))
                            cmdBE_Begleit.ExecuteNonQuery()
                        End Try
                        'Try, um die Tabellen wieder neu zu zuknüpfen
                        If readerUpdate("ReconnectTabelle") Then
                            Try
                                ' ReconnectBackendTable opens the frontend through DAO, separately
                                ' from the OleDb connections held open here.
                                ReconnectBackendTable(backendDb, readerUpdate("Tabellenname"))
                            Catch ex As Exception
                                ' A relink failure is logged with the statement's SQL text and the
                                ' same message prefix as a statement failure.
                                cmdBE_Begleit.Parameters.Clear()
                                cmdBE_Begleit.CommandText = "INSERT INTO tblUpdateLog ([DateTime], [OldVersion], [NewVersion], [VersionUpdateID], [SortID], [SQL], [Message]) VALUES (@DateTime, " _
                                                            & "@OldVersion, " _
                                                            & "@NewVersion, " _
                                                            & "@VersionUpdateID, " _
                                                            & "@SortID, " _
                                                            & "@SQL, " _
                                                            & "@Message)"
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("DateTime", OleDbType.Date) With {.Value = Now})
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("OldVersion", strOldVersion))
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("NewVersion", strNewVersion))
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("UpdateVersionID", intVersionUpdateID))
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("SortID", readerUpdate("ReihenfolgeID")))
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("SQL", strSQL))
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("Message", "BE-Update Fehler: " & ex.Message))
                                cmdBE_Begleit.ExecuteNonQuery()
                            End Try
                        End If
                    End While
                End If
                ' An OleDbCommand cannot execute again while its reader is open, so this must
                ' happen before cmdVersion is reused.
                readerUpdate.Close()

                'Daten aus z_tblVersionUpdates anzeigen
                'OleDbConnection Objekt erzeugt
                cmdVersion.Parameters.Clear()
                ' Second pass over the same step: the DML=True rows run against the frontend.
                cmdVersion.CommandText = OleDbSQL
                cmdVersion.Parameters.Add(New OleDbParameter("VersionID", intVersionUpdateID))
                cmdVersion.Parameters.Add(New OleDbParameter("DML", OleDbType.Boolean) With {.Value = True})
                ' The first reader is replaced here. Only this second reader is closed in Finally,
                ' which runs after the return below.
                readerUpdate = cmdVersion.ExecuteReader

                'Daten aus z_tblVersionUpdates abarbeiten
                If readerUpdate.HasRows Then
                    ' Same loop as the backend pass, except that each statement goes to the
                    ' frontend through cmdFE_DML.
                    While readerUpdate.Read
                        'StrSQL zuweisen
                        strSQL = readerUpdate("SQLAnweisung")
                        ' Stored statements carry no parameters, so a clear command keeps the text
                        ' from binding stale values.
                        cmdFE_DML.Parameters.Clear()

                        'Die Befehle direkt ausführen.
                        cmdFE_DML.CommandText = strSQL
                        'Try, ob es funktioniert hat und in die Log schreiben
                        Try
                            'Befehl ausführen.
                            cmdFE_DML.ExecuteNonQuery()
                            'Bei Erfolgreichem Befehlsdurchlauf.
                            cmdBE_Begleit.Parameters.Clear()
                            ' Log rows for both passes look alike; only the SQL text shows whether
                            ' a statement was run against the frontend or the backend.
                            cmdBE_Begleit.CommandText = "INSERT INTO tblUpdateLog ([DateTime], [OldVersion], [NewVersion], [VersionUpdateID], [SortID], [SQL], [Message]) VALUES (@DateTime, " _
                                                        & "@OldVersion, " _
                                                        & "@NewVersion, " _
                                                        & "@VersionUpdateID, " _
                                                        & "@SortID, " _
                                                        & "@SQL, " _
                                                        & "@Message)"
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("DateTime", OleDbType.Date) With {.Value = Now})
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("OldVersion", strOldVersion))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("NewVersion", strNewVersion))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("UpdateVersionID", intVersionUpdateID))
                            ' ReihenfolgeID of the current row, which lets a log row be traced
                            ' back to its stored statement.
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("SortID", readerUpdate("ReihenfolgeID")))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("SQL", strSQL))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("Message", "ok"))
                            cmdBE_Begleit.ExecuteNonQuery()

                        Catch ex As Exception
                            ' As in the backend pass, the failure is recorded and the loop
                            ' continues.
                            cmdBE_Begleit.Parameters.Clear()
                            cmdBE_Begleit.CommandText = "INSERT INTO tblUpdateLog ([DateTime], [OldVersion], [NewVersion], [VersionUpdateID], [SortID], [SQL], [Message]) VALUES (@DateTime, " _
                                                        & "@OldVersion, " _
                                                        & "@NewVersion, " _
                                                        & "@VersionUpdateID, " _
                                                        & "@SortID, " _
                                                        & "@SQL, " _
                                                        & "@Message)"
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("DateTime", OleDbType.Date) With {.Value = Now})
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("OldVersion", strOldVersion))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("NewVersion", strNewVersion))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("UpdateVersionID", intVersionUpdateID))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("SortID", readerUpdate("ReihenfolgeID")))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("SQL", strSQL))
                            cmdBE_Begleit.Parameters.Add(New OleDbParameter("Message", "BE-Update Fehler: " & ex.Message))
                            cmdBE_Begleit.ExecuteNonQuery()
                        End Try
                        'Try, um die Tabellen wieder neu zu zuknüpfen
                        If readerUpdate("ReconnectTabelle") Then
                            ' Flagged tables are relinked after frontend statements as well.
                            Try
                                ' The table name comes from the update row. A name that the
                                ' frontend does not have raises an error, which is logged below.
                                ReconnectBackendTable(backendDb, readerUpdate("Tabellenname"))
                            Catch ex As Exception
                                ' Logged in the same layout as the other failures of this pass.
                                cmdBE_Begleit.Parameters.Clear()
                                cmdBE_Begleit.CommandText = "INSERT INTO tblUpdateLog ([DateTime], [OldVersion], [NewVersion], [VersionUpdateID], [SortID], [SQL], [Message]) VALUES (@DateTime, " _
                                                            & "@OldVersion, " _
                                                            & "@NewVersion, " _
                                                            & "@VersionUpdateID, " _
                                                            & "@SortID, " _
                                                            & "@SQL, " _
                                                            & "@Message)"
                                ' These parameters fill the seven placeholders in the order they
                                ' are added.
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("DateTime", OleDbType.Date) With {.Value = Now})
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("OldVersion", strOldVersion))
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("NewVersion", strNewVersion))
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("UpdateVersionID", intVersionUpdateID))
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("SortID", readerUpdate("ReihenfolgeID")))
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("SQL", strSQL))
                                cmdBE_Begleit.Parameters.Add(New OleDbParameter("Message", "BE-Update Fehler: " & ex.Message))
                                cmdBE_Begleit.ExecuteNonQuery()
                            End Try
                        End If
                    End While
                End If

                'Nun noch die Backend Daten speichern.
                UpdateBackendProperties(backendDb, strOldVersion)

                'Version in der Tabelle z_tblVersionBE im BE schreiben
                cmdBE.Parameters.Clear()
                ' Written only after both passes and the DAO schema changes. If an earlier step
                ' throws, the backend keeps its old version and the step can be run again.
                cmdBE.Parameters.Add(New OleDbParameter("Version", strNewVersion))
                ' Without a WHERE clause, every row of z_tblVersionBE receives the new version.
                cmdBE.CommandText = "UPDATE z_tblVersionBE" _
                                    & " SET Version = @Version"
                ' This write uses the backend connection opened at the start.
                cmdBE.ExecuteNonQuery()

                ' True means the step was processed. Failures of single statements are visible
                ' only in tblUpdateLog.
                Return True

            Catch ex As Exception
                ' A bare Throw keeps the original stack trace; the Finally block below still runs.
                Throw
            Finally
                ' The reader is closed before the connections, and both connections are closed and
                ' disposed on every path out of the Try.
                If readerUpdate IsNot Nothing Then
                    readerUpdate.Close()
                End If
                anabconnFE.Close()
                anabconnFE.Dispose()
                anabconnBE.Close()
                anabconnBE.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Tabelle neu zuknüpfen. Wird in der GWU angepasst. um andere DBs zu ziehen.
        ''' </summary>
        ''' <param name="backendDb">Die BE-Datenbank.</param>
        ''' <param name="tableName">Die zuverknüpfende Tabelle.</param>
        ''' <remarks>Die Datenbank Verbindung einmal dynamsch generieren und dann dort neu zuknüpfen.</remarks>
        Public Sub ReconnectBackendTable(backendDb As String, tableName As String)
            Dim dbFE As Database
            Dim dbtFE As TableDef

            ' DAO opens the frontend file directly; the table link is changed there, not through
            ' OleDb.
            dbFE = (New DBEngine).OpenDatabase(_database)
            Try
                ' DAO raises an error when no table of that name exists, and the Finally block
                ' still closes the database.
                dbtFE = dbFE.TableDefs(tableName)
                ' The connect string has the form ";DATABASE=" followed by the backend path, which
                ' is the same form GetLinkedBackend strips off again.
                dbtFE.Connect = ";DATABASE=" & backendDb
                ' RefreshLink applies the new connect string and fails if the backend file or
                ' table cannot be reached.
                dbtFE.RefreshLink()
            Finally
                dbFE.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Alle Tabelle im FE wieder mit dem Backend verknüpfen (ggf. angepasster Pfad).
        ''' </summary>
        ''' <param name="backendDatabase">Den Pfad zur BE-Datenbank.</param>
        ''' <remarks>Wird z.B. in der GWU angepasst. um andere DBs zu ziehen.
        ''' Die Datenbank Verbindung einmal dynamsch generieren und dann dort neu zuknüpfen.</remarks>
        Public Sub ReconnectBackendTables(backendDatabase As String)
            ' Relinks every linked table in the frontend to the given backend.
            Dim FE As Database, FETD As TableDef
            FE = (New DBEngine).OpenDatabase(_database)
            For Each FETD In FE.TableDefs
                ' Local tables have an empty Connect, so only linked tables are changed.
                If Len(FETD.Connect) > 0 Then
                    FETD.Connect = ";DATABASE=" & backendDatabase
                    Try
                        ' A table that fails to relink is traced and skipped. The loop goes on, so
                        ' after errors some tables can point to the new backend while others do
                        ' not.
                        FETD.RefreshLink()
                    Catch ex As COMException
                        TraceHelper.WriteTraceException(ex, 0)
                    End Try
                End If
            Next
            ' Closed only after the loop; a non-COM exception in the loop would leave the method
            ' before this line.
            FE.Close()
        End Sub

        ''' <summary>
        ''' Die BE-Datenbank mit dem FE verknüpfen.
        ''' </summary>
        ''' <param name="backendDatabase">Den Pfad zur BE-Datenbank</param>
        ''' <remarks></remarks>
        Public Sub LinkBackend(backendDatabase As String)
            ' Linking a backend is done by relinking all linked tables to it.
            ReconnectBackendTables(backendDatabase)
        End Sub

        Public Function GetLinkedBackend() As String
            Dim db = (New DBEngine).OpenDatabase(_database)
            ' tblCompany stands for the whole link set; its connect string is taken as the linked
            ' backend path.
            Dim tableDef As TableDef = db.TableDefs("tblCompany")
            Dim result As String

            ' ";DATABASE=" is 10 characters, so a connect string of that length or shorter holds
            ' no path.
            If String.IsNullOrEmpty(tableDef.Connect) OrElse tableDef.Connect.Length <= 10 Then
                result = String.Empty
            Else
                ' Substring(10) drops the prefix; ";DATABASE=be.accdb" yields "be.accdb".
                result = tableDef.Connect.Substring(10)
            End If

            db.Close()

            Return result
        End Function

        ''' <summary>
        ''' Returns dtVersion from the first row that ExecuteScalar reads, or Nothing when
        ''' z_tblVersionFE is empty.
        ''' </summary>
        Public Function GetVersion() As String
            Dim result As String

            Using dbConnection As New OleDbConnection(DataUtility.GetConnectionString(_database))
                dbConnection.Open()

                Dim cmd As New OleDbCommand()
                cmd.Connection = dbConnection
                cmd.CommandText = "SELECT dtVersion FROM z_tblVersionFE"
                result = cmd.ExecuteScalar()

                dbConnection.Close()
            End Using

            Return result
        End Function

        ''' <summary>
        ''' Builds one line "NeueVersion: Beschreibung" for each step whose AlteVersion is at or
        ''' above the given version. The lines are joined with line breaks, in ID order.
        ''' </summary>
        Public Function GetBackendVersionDescriptionRange(fromOldVersion As String) As String
            Dim result As String = String.Empty
            Dim majorFromOldVersion As Integer

            Try
                ' In de-DE the dot is the group separator, and NumberStyles.Number allows it.
                ' "1.002" therefore parses as the whole number 1002, so three decimal places
                ' compare correctly as integers.
                majorFromOldVersion = Integer.Parse(fromOldVersion, NumberStyles.Number, New CultureInfo("de-DE").NumberFormat)
            Catch ex As Exception
                Throw New ArgumentException("The fromOldVersion parameter should be in the format x.xxx", ex)
            End Try

            Using dbConnection As New OleDbConnection(DataUtility.GetConnectionString(_database))
                dbConnection.Open()

                Dim dbCommand As New OleDbCommand()
                dbCommand.Connection = dbConnection
                ' Rows with a null AlteVersion are excluded here, so the Parse in the loop never
                ' receives DBNull.
                dbCommand.CommandText = "SELECT AlteVersion, NeueVersion, Beschreibung FROM z_tblVersionen WHERE AlteVersion IS NOT NULL ORDER BY ID"
                Dim reader As OleDbDataReader = dbCommand.ExecuteReader

                While reader.Read
                    ' With fromOldVersion "1.002" (1002), a step from "1.001" (1001) is skipped,
                    ' while steps from "1.002" and "1.003" are listed. Steps without a description
                    ' are left out.
                    If Integer.Parse(reader("AlteVersion"), NumberStyles.Number, New CultureInfo("de-DE").NumberFormat) >= majorFromOldVersion AndAlso Not IsDBNull(reader("Beschreibung")) Then
                        If Not String.IsNullOrEmpty(result) Then
                            ' A separator is added only between entries, so the result has no
                            ' leading or trailing line break.
                            result += ControlChars.NewLine
                        End If
                        ' An empty string is returned when no step qualifies.
                        result &= reader("NeueVersion").ToString & ": " & reader("Beschreibung")
                    End If
                End While

                reader.Close()

                dbConnection.Close()
            End Using
            Return result
        End Function

        ''' <summary>
        ''' The class keeps no open connection between calls, so disposing only sets the flag.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not disposedValue Then

            End If
            disposedValue = True
        End Sub

        Private disposedValue As Boolean

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Suppressing finalization has no effect here because the class declares no finalizer.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Writes out the stored template for each row of z_tblPathToOfficeTemplate1 under
        ''' restoreBasePath, but only where no file exists at the target. Existing files are never
        ''' overwritten.
        ''' </summary>
        Public Async Function RestoreReportTemplatesAsync(restoreBasePath As String) As Task
            Using connection = New OleDbConnection(DataUtility.GetConnectionString(_database))
                Using command = New OleDbCommand()
                    connection.Open()
                    command.Connection = connection
                    command.CommandText = "SELECT ID, dtPath FROM z_tblPathToOfficeTemplate1"
                    ' ExecuteReaderAsync returns a DbDataReader, which is cast back to the OleDb
                    ' type.
                    Dim reader = CType(Await command.ExecuteReaderAsync(), OleDbDataReader)

                    While Await reader.ReadAsync()
                        ' CInt throws on a null ID, which ends the whole restore.
                        Dim recordId As Integer = CInt(reader("ID"))
                        Dim relativeTemplatePath = reader("dtPath").ToString()
                        ' Path.Combine returns dtPath unchanged when dtPath is rooted, so such
                        ' rows ignore restoreBasePath.
                        Dim restorePath = System.IO.Path.Combine(restoreBasePath, relativeTemplatePath)

                        ' The file check makes the method safe to call repeatedly; only missing
                        ' templates are written.
                        If Not My.Computer.FileSystem.FileExists(restorePath) Then
                            TraceHelper.WriteTrace($"RestoreReportTemplates: restoring report template {restorePath}.", 0)

                            ' The row is passed by table, blob column dtTemplate, key column ID
                            ' and record ID, together with the target file path.
                            DataUtility.RestoreBLOB(_database, "z_tblPathToOfficeTemplate1", "dtTemplate", "ID", recordId, restorePath, "*")
                        End If
                    End While

                    ' Readers and connections are closed explicitly here; the Using blocks dispose
                    ' them as well if the loop throws.
                    reader.Close()
                    connection.Close()
                End Using
            End Using
        End Function
    End Class
End Namespace
