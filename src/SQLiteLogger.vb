' Stores amateur-radio contact records in one SQLite table, adif_log, and reads them back as typed
' entries or as a DataTable. Construction chooses the database file, creates it if absent and
' brings the table up to the current column set, so every later call can assume the schema exists.
' Rows arrive three ways: a late-bound live contact written on a background task, a typed QSOEntry
' through InsertQSO, and whole ADIF files through ImportSingleAdiFileAsync, with the GUID column
' used to detect duplicates. Apart from the schema setup run by the constructor, each database
' method opens its own short-lived connection from the shared connection string and catches and
' logs its own errors instead of throwing. Inserts and full-row updates are reported through the
' QSOInserted and QSOUpdated events.
Imports System.Data.SQLite
Imports System.IO
Imports System.Text
Imports System.Globalization

''' <summary>
''' Keeps no connection open between calls; the only instance state is the file path and connection
''' string fixed in the constructor, so calls running on background tasks never share a connection
''' object.
''' </summary>
Public Class SQLiteLogger
    ''' <summary>
    ''' Either the caller-supplied file or twigger-log.sqlite in the application's base directory,
    ''' fixed for the lifetime of the instance.
    ''' </summary>
    Private ReadOnly dbPath As String
    Private ReadOnly connectionString As String

    ''' <summary>
    ''' Event raised after a new QSO has been successfully written to the SQLite database.
    ''' </summary>
    ''' <param name="qsoCall">The callsign of the newly inserted QSO.</param>
    ''' <param name="newId">The ID of the newly inserted QSO.</param>
    Public Event QSOInserted(qsoCall As String, newId As Long)

    ''' <summary>
    ''' Event raised after an existing QSO has been successfully updated in the SQLite database.
    ''' </summary>
    ''' <param name="id">The ID of the updated QSO.</param>
    Public Event QSOUpdated(id As Long)


    ''' <summary>
    ''' Creates a new SQLiteLogger and ensures that the SQLite database and table schema are initialized.
    ''' </summary>
    Public Sub New(Optional databaseFile As String = Nothing)
        ' If(databaseFile, ...) replaces only Nothing, so any other string passed in, including a
        ' relative path, is used as given.
        dbPath = If(databaseFile, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "twigger-log.sqlite"))
        ' Version=3 selects the SQLite 3 file format in the System.Data.SQLite provider.
        connectionString = $"Data Source={dbPath};Version=3;"

        ' Create new database file
        If Not File.Exists(dbPath) Then
            ' CreateFile only produces an empty database file; the table itself is created by
            ' EnsureSchema below, which runs whether or not the file was just made.
            SQLiteConnection.CreateFile(dbPath)
            Logger.WriteDebug("SQLiteLogger.New: Database created at " & dbPath, 1)
        Else
            Logger.WriteDebug("SQLiteLogger.New: Database already exists " & dbPath, 1)
        End If

        ' Must finish before any other method is used, since every query assumes adif_log and its
        ' three later columns exist; a failure here propagates out of the constructor because
        ' EnsureSchema has no handler.
        EnsureSchema()
    End Sub

    ''' <summary>
    ''' Two-stage migration: CREATE TABLE IF NOT EXISTS builds the base nineteen-column layout for a
    ''' new file, then whichever of DXCC, COUNTRY and COUNTRY_SOURCE an older file lacks is appended
    ''' with ALTER TABLE. Running it again on an up-to-date file changes nothing.
    ''' </summary>
    Private Sub EnsureSchema()
        Using conn As New SQLiteConnection(connectionString)
            conn.Open()

            ' Create the table if it doesn't exist
            Dim createSql = "
                CREATE TABLE IF NOT EXISTS adif_log (
                    id INTEGER PRIMARY KEY AUTOINCREMENT,
                    CALL TEXT,
                    QSO_DATE TEXT,
                    TIME_ON TEXT,
                    FREQ TEXT,
                    FREQ_RX TEXT,
                    BAND TEXT,
                    BAND_RX TEXT,
                    MODE TEXT,
                    RST_RCVD TEXT,
                    RST_SENT TEXT,
                    NAME TEXT,
                    QTH TEXT,
                    STATION_CALLSIGN TEXT,
                    COMMENT TEXT,
                    ANT_AZ TEXT,
                    GUID TEXT UNIQUE,
                    CREATED_UTC TEXT,
                    SRC TEXT
                );"
            ' GUID TEXT UNIQUE makes SQLite refuse a second row with the same non-null GUID;
            ' InsertQSO then fails and logs, while the INSERT OR IGNORE in WriteQSOToSQLiteAsync
            ' silently drops the row.
            Using cmd As New SQLiteCommand(createSql, conn)
                cmd.ExecuteNonQuery()
            End Using

            ' Add missing new columns
            Using tx = conn.BeginTransaction()
                Dim existing = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

                ' The column list is read inside the same transaction as the ALTERs, so both see
                ' the same schema.
                Using cmdInfo As New SQLiteCommand("PRAGMA table_info(adif_log)", conn, tx)
                    Using rdr = cmdInfo.ExecuteReader()
                        While rdr.Read()
                            existing.Add(rdr("name").ToString())
                        End While
                    End Using
                End Using

                ' Each definition is "name type"; the name is the text before the first space,
                ' e.g. "COUNTRY_SOURCE TEXT" gives COUNTRY_SOURCE. A column added to this list
                ' must also be added to the INSERT statements and readers below.
                For Each colDef In {"DXCC INTEGER", "COUNTRY TEXT", "COUNTRY_SOURCE TEXT"}
                    Dim colName = colDef.Split(" "c)(0)
                    If Not existing.Contains(colName) Then
                        Using alter As New SQLiteCommand("ALTER TABLE adif_log ADD COLUMN " & colDef, conn, tx)
                            alter.ExecuteNonQuery()
                        End Using
                    End If
                Next
                ' All ALTERs commit together; if one fails before this point, disposing the
                ' uncommitted transaction rolls back any columns already added in this run.
                tx.Commit()
            End Using
        End Using

        Logger.WriteDebug("SQLiteLogger.EnsureSchema: Table adif_log ensured", 1)
    End Sub


    ''' <summary>
    ''' Translates property names of the in-memory contact objects to column names where the two
    ''' differ; lookup ignores case, so "rstrec" also maps to RST_RCVD.
    ''' </summary>
    Private Shared ReadOnly PropertyMap As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"CALLSIGN", "CALL"},
        {"RSTREC", "RST_RCVD"},
        {"RSTSENT", "RST_SENT"},
        {"DATESTARTADIF", "QSO_DATE"},
        {"TIMESTARTADIF", "TIME_ON"},
        {"STATIONCALLSIGN", "STATION_CALLSIGN"},
        {"COUNTRYSOURCE", "COUNTRY_SOURCE"}
    }

    ''' <summary>
    ''' Names absent from PropertyMap pass through unchanged, e.g. "Mode" stays "Mode", which still
    ''' matches the MODE column because SQLite column names ignore case.
    ''' </summary>
    Private Function MapPropertyToColumn(propName As String) As String
        If PropertyMap.ContainsKey(propName) Then
            Return PropertyMap(propName)
        End If
        Return propName
    End Function

    ''' <summary>
    ''' Fire-and-forget wrapper around WriteQSOToSQLiteAsync: the task is not awaited, so this
    ''' returns before the insert runs and failures only reach the debug log. The station callsign
    ''' is read here on the calling thread, so the stored value is the one current when the contact
    ''' was logged, not when the background insert happens.
    ''' </summary>
    Public Sub WriteQSOToSQLiteNonBlocking(logDataNew As Object)
        Logger.WriteDebug("SQLiteLogger.WriteQSOToSQLiteNonBlocking: START")
        Dim stationCall = Form1.myCallsign

        Task.Run(Async Function()
                     Try
                         Await WriteQSOToSQLiteAsync(logDataNew, stationCall)
                     Catch ex As Exception
                         Logger.WriteDebug("SQLiteLogger.WriteQSOToSQLiteNonBlocking: " & ex.Message, 2)
                     End Try
                 End Function)
    End Sub

    ''' <summary>
    ''' Single entry point the import loop uses for field lookup; how a field is found or what a
    ''' missing one yields is decided by AdifRecordReader.
    ''' </summary>
    Private Function GetAdifValue(entry As Dictionary(Of String, String), fieldName As String) As String
        Return AdifRecordReader.Value(entry, fieldName)
    End Function

    ''' <summary>
    ''' Reads rows newest first into QSOEntry objects, converting the text date, time and frequency
    ''' columns back to typed values. Because dates are stored as yyyyMMdd and times as HHmmss text,
    ''' the plain string sort in ORDER BY matches chronological order. A maxRows of zero or less
    ''' adds no LIMIT. On any error the entries read so far are returned and the error is only
    ''' logged.
    ''' </summary>
    Public Function LoadAllQSOs_List(Optional maxRows As Integer = 0) As List(Of QSOEntry)
        Dim result As New List(Of QSOEntry)

        Try
            Using conn As New SQLiteConnection(connectionString)
                conn.Open()

                Dim query = "SELECT * FROM adif_log ORDER BY QSO_DATE DESC, TIME_ON DESC"
                If maxRows > 0 Then query &= $" LIMIT {maxRows}"

                Using cmd As New SQLiteCommand(query, conn)
                    Using reader As SQLiteDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            ' DBNull columns become empty strings through ToString, so the text
                            ' properties filled here are never Nothing; DXCC is read as a string
                            ' even though its column is INTEGER.
                            result.Add(New QSOEntry() With {
                            .ID = CType(reader("id"), Long),
                            .Callsign = reader("CALL").ToString(),
                            .QSO_DATE = ParseDateSafe(reader("QSO_DATE")),
                            .TIME_ON = ParseTimeSafe(reader("TIME_ON")),
                            .FREQ = ParseDoubleSafe(reader("FREQ")),
                            .FREQ_RX = ParseDoubleSafe(reader("FREQ_RX")),
                            .BAND = reader("BAND").ToString(),
                            .BAND_RX = reader("BAND_RX").ToString(),
                            .MODE = reader("MODE").ToString(),
                            .RST_RCVD = reader("RST_RCVD").ToString(),
                            .RST_SENT = reader("RST_SENT").ToString(),
                            .NAME = reader("NAME").ToString(),
                            .QTH = reader("QTH").ToString(),
                            .DXCC = reader("DXCC").ToString(),
                            .COUNTRY = reader("COUNTRY").ToString(),
                            .CountrySource = reader("COUNTRY_SOURCE").ToString(),
                            .COMMENT = reader("COMMENT").ToString(),
                            .STATION_CALLSIGN = reader("STATION_CALLSIGN").ToString(),
                            .ANT_AZ = reader("ANT_AZ").ToString(),
                            .GUID = reader("GUID").ToString(),
                            .SRC = reader("SRC").ToString(),
                            .CREATED_UTC = reader("CREATED_UTC").ToString()
                        })
                        End While
                    End Using
                End Using
            End Using

            Logger.WriteDebug($"SQLiteLogger.LoadAllQSOs_List(): Loaded {result.Count} QSOs")
        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.LoadAllQSOs_List() error: {ex.Message}", 2)
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Returns Nothing for NULL or unparseable input rather than throwing, so one bad row cannot
    ''' stop LoadAllQSOs_List.
    ''' </summary>
    Private Function ParseDateSafe(val As Object) As Date?
        If val Is Nothing OrElse IsDBNull(val) Then Return Nothing

        Dim s = val.ToString().Trim()

        ' Pure yyyyMMdd string?
        If s.Length = 8 AndAlso IsNumeric(s) Then
            ' An 8-digit value is read strictly as yyyyMMdd, e.g. "20240315" becomes 15 March
            ' 2024; one that is no calendar date, such as "20240230", gives no date.
            Dim day As Date
            If DateTime.TryParseExact(s, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, day) Then Return day
            Return Nothing
        End If

        ' Try parsing as regular date/time
        Dim parsed As Date
        ' Text that is not eight digits falls back to Date.TryParse with the current culture, so a
        ' form such as "2024-03-15" still reads, while ambiguous forms like "03/04/2024" are
        ' interpreted by the machine's regional settings.
        If Date.TryParse(s, parsed) Then
            Return parsed
        End If

        ' Invalid or unparseable
        Return Nothing
    End Function

    ''' <summary>
    ''' Digit-only text is treated as ADIF HHmm or HHmmss, other text goes to TimeSpan.TryParse, and
    ''' NULL, blank, unparseable or exception-raising input all yield Nothing.
    ''' </summary>
    Private Function ParseTimeSafe(val As Object) As TimeSpan?
        Try
            If val Is Nothing OrElse IsDBNull(val) Then Return Nothing

            Dim s = val.ToString().Trim()
            If String.IsNullOrEmpty(s) Then Return Nothing

            ' If it looks numeric (ADIF style HHmm or HHmmss), convert to hh:mm:ss
            If s.All(AddressOf Char.IsDigit) Then
                ' Four digits are HHmm, so seconds are appended: "1230" becomes "123000", i.e.
                ' 12:30:00.
                If s.Length = 4 Then s &= "00"
                ' Shorter strings are zero-padded on the left, so "12345" becomes "012345", i.e.
                ' 01:23:45; strings longer than six digits keep only their first six in the
                ' Substring calls below.
                If s.Length < 6 Then s = s.PadLeft(6, "0"c)
                Dim h = Integer.Parse(s.Substring(0, 2))
                Dim m = Integer.Parse(s.Substring(2, 2))
                Dim sec = Integer.Parse(s.Substring(4, 2))
                Return New TimeSpan(h, m, sec)
            End If

            ' Otherwise try parsing as a TimeSpan directly
            Dim parsed As TimeSpan
            ' Non-digit text such as "12:30:00" is handed to TimeSpan.TryParse directly.
            If TimeSpan.TryParse(s, parsed) Then
                Return parsed
            End If

            ' If parsing fails → return Nothing
            Return Nothing
        Catch ex As Exception
            Logger.WriteDebug($"ParseTimeSafe(): invalid time value '{val}'", 3)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Parses with the invariant culture, where only '.' is the decimal separator;
    ''' NumberStyles.Float allows sign, exponent and surrounding spaces but no thousands separators,
    ''' so "14.074" gives 14.074 and "14,074" gives Nothing. This matches the writers below, which
    ''' replace ',' with '.' before storing.
    ''' </summary>
    Private Function ParseDoubleSafe(val As Object) As Double?
        If val Is Nothing OrElse IsDBNull(val) Then Return Nothing

        Dim s = val.ToString().Trim()
        If String.IsNullOrEmpty(s) Then Return Nothing

        Dim d As Double
        If Double.TryParse(s, Globalization.NumberStyles.Float, CultureInfo.InvariantCulture, d) Then
            Return d
        End If

        Logger.WriteDebug($"ParseDoubleSafe(): cannot parse '{s}'", 3)
        Return Nothing
    End Function

    ''' <summary>
    ''' A failure returns 0, the same value as an empty table, so the result alone cannot tell the
    ''' two apart.
    ''' </summary>
    Public Function GetTotalQsoCount() As Integer
        Try
            Using conn As New SQLiteConnection(connectionString)
                conn.Open()
                Using cmd As New SQLiteCommand("SELECT COUNT(*) FROM adif_log;", conn)
                    Return Convert.ToInt32(cmd.ExecuteScalar())
                End Using
            End Using
        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.GetTotalQsoCount() error: {ex.Message}", 2)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Incremental fetch: callers pass the highest id they already hold and get only rows added
    ''' since, in ascending id order, so the last row's id is the next lastId. With AUTOINCREMENT,
    ''' SQLite never reuses an id, so a row added after deletes still has a larger id. On error the
    ''' table is returned as it stands, possibly empty.
    ''' </summary>
    Public Function LoadNewQSOs(ByVal lastId As Long) As DataTable
        Dim result As New DataTable()

        Try
            Dim sql = "SELECT id, CALL, QSO_DATE, TIME_ON, FREQ, BAND, MODE, NAME, COMMENT, QTH, RST_RCVD, RST_SENT, FREQ_RX, BAND_RX, STATION_CALLSIGN, GUID, ANT_AZ, DXCC, COUNTRY, COUNTRY_SOURCE FROM adif_log WHERE id > @LastId ORDER BY id ASC"
            Using conn As New SQLiteConnection(connectionString)
                conn.Open()
                Using cmd As New SQLiteCommand(sql, conn)
                    cmd.Parameters.AddWithValue("@LastId", lastId)
                    Using adapter As New SQLiteDataAdapter(cmd)
                        adapter.Fill(result)
                    End Using
                End Using
            End Using

            Logger.WriteDebug($"SQLiteLogger.LoadNewQSOs(): Loaded {result.Rows.Count} new QSOs (id>{lastId})")
        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.LoadNewQSOs() error: {ex.Message}", 2)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Writes a typed QSOEntry with a plain INSERT, so a GUID already present violates the UNIQUE
    ''' constraint, the exception is logged and no event is raised. On success QSOInserted fires
    ''' synchronously on the calling thread with the new row id.
    ''' </summary>
    Public Sub InsertQSO(q As QSOEntry)
        Try
            Using conn As New SQLiteConnection(connectionString)
                conn.Open()

                Using cmd As New SQLiteCommand("
                INSERT INTO adif_log
                (CALL, QSO_DATE, TIME_ON, FREQ, FREQ_RX, BAND, BAND_RX, MODE,
                 RST_RCVD, RST_SENT, NAME, QTH, STATION_CALLSIGN, COMMENT, ANT_AZ, GUID, CREATED_UTC, SRC, DXCC, COUNTRY, COUNTRY_SOURCE)
                VALUES
                (@CALL, @QSO_DATE, @TIME_ON, @FREQ, @FREQ_RX, @BAND, @BAND_RX, @MODE,
                 @RST_RCVD, @RST_SENT, @NAME, @QTH, @STATION_CALLSIGN, @COMMENT, @ANT_AZ, @GUID, @CREATED_UTC, @SRC, @DXCC, @COUNTRY, @COUNTRY_SOURCE)", conn)

                    cmd.Parameters.AddWithValue("@CALL", q.Callsign)
                    ' Dates and times go in the same compact text forms the readers parse: a date
                    ' as eight digits yyyyMMdd, and a TIME_ON of 9:05:07 as "090507"; a missing
                    ' value is stored as NULL.
                    cmd.Parameters.AddWithValue("@QSO_DATE", If(q.QSO_DATE.HasValue, q.QSO_DATE.Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture), DBNull.Value))
                    cmd.Parameters.AddWithValue("@TIME_ON", If(q.TIME_ON.HasValue, q.TIME_ON.Value.ToString("hhmmss", CultureInfo.InvariantCulture), DBNull.Value))
                    cmd.Parameters.AddWithValue("@FREQ", q.FREQ)
                    cmd.Parameters.AddWithValue("@FREQ_RX", q.FREQ_RX)
                    cmd.Parameters.AddWithValue("@BAND", q.BAND)
                    cmd.Parameters.AddWithValue("@BAND_RX", q.BAND_RX)
                    cmd.Parameters.AddWithValue("@MODE", q.MODE)
                    cmd.Parameters.AddWithValue("@RST_RCVD", q.RST_RCVD)
                    cmd.Parameters.AddWithValue("@RST_SENT", q.RST_SENT)
                    cmd.Parameters.AddWithValue("@NAME", q.NAME)
                    cmd.Parameters.AddWithValue("@QTH", q.QTH)
                    cmd.Parameters.AddWithValue("@STATION_CALLSIGN", q.STATION_CALLSIGN)
                    cmd.Parameters.AddWithValue("@COMMENT", q.COMMENT)
                    cmd.Parameters.AddWithValue("@ANT_AZ", q.ANT_AZ)
                    cmd.Parameters.AddWithValue("@GUID", q.GUID)
                    cmd.Parameters.AddWithValue("@CREATED_UTC", q.CREATED_UTC)
                    cmd.Parameters.AddWithValue("@SRC", q.SRC)
                    ' Blank or whitespace-only DXCC text is stored as NULL rather than as empty
                    ' text.
                    cmd.Parameters.AddWithValue("@DXCC", If(String.IsNullOrWhiteSpace(q.DXCC), DBNull.Value, q.DXCC))
                    cmd.Parameters.AddWithValue("@COUNTRY", q.COUNTRY)
                    cmd.Parameters.AddWithValue("@COUNTRY_SOURCE", q.CountrySource)

                    cmd.ExecuteNonQuery()
                End Using

                ' get new QSO id
                Using cmdId As New SQLiteCommand("SELECT last_insert_rowid();", conn)
                    ' last_insert_rowid is tracked per connection, and this connection has run
                    ' only the INSERT above, so the value is the id of that row.
                    Dim newId As Long = Convert.ToInt64(cmdId.ExecuteScalar())
                    RaiseEvent QSOInserted(q.Callsign, newId)
                End Using

            End Using

        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.InsertQSO() error: {ex.Message}", 2)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the editable fields of the row with id q.ID; STATION_CALLSIGN, GUID, CREATED_UTC
    ''' and SRC keep their stored values. QSOUpdated is raised after the statement runs even when no
    ''' row had that id, since the affected-row count is not checked.
    ''' </summary>
    Public Sub UpdateQSO(q As QSOEntry)
        Try
            Using conn As New SQLiteConnection(connectionString)
                conn.Open()
                ' SQLite evaluates every SET expression against the row as it was before the
                ' update, so the CASE tests compare the stored CALL and QSO_DATE with the new
                ' ones. The country fields survive only if the callsign is unchanged apart from
                ' case and the date is equal: changing dl1abc to DL1ABC keeps them, changing it to
                ' DL2XYZ sets all three to NULL. A NULL date on either side makes the comparison
                ' fail and clears them too.
                Using cmd As New SQLiteCommand("
                UPDATE adif_log SET
                    CALL=@CALL, QSO_DATE=@QSO_DATE, TIME_ON=@TIME_ON, FREQ=@FREQ, FREQ_RX=@FREQ_RX,
                    BAND=@BAND, BAND_RX=@BAND_RX, MODE=@MODE, RST_RCVD=@RST_RCVD, RST_SENT=@RST_SENT,
                    NAME=@NAME, QTH=@QTH, COMMENT=@COMMENT, ANT_AZ=@ANT_AZ,
                    DXCC=CASE WHEN UPPER(CALL)=UPPER(@CALL) AND QSO_DATE=@QSO_DATE THEN DXCC ELSE NULL END,
                    COUNTRY=CASE WHEN UPPER(CALL)=UPPER(@CALL) AND QSO_DATE=@QSO_DATE THEN COUNTRY ELSE NULL END,
                    COUNTRY_SOURCE=CASE WHEN UPPER(CALL)=UPPER(@CALL) AND QSO_DATE=@QSO_DATE THEN COUNTRY_SOURCE ELSE NULL END
                WHERE id=@ID", conn)
                    cmd.Parameters.AddWithValue("@CALL", q.Callsign)
                    cmd.Parameters.AddWithValue("@QSO_DATE", If(q.QSO_DATE.HasValue, q.QSO_DATE.Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture), DBNull.Value))
                    cmd.Parameters.AddWithValue("@TIME_ON", If(q.TIME_ON.HasValue, q.TIME_ON.Value.ToString("hhmmss", CultureInfo.InvariantCulture), DBNull.Value))
                    cmd.Parameters.AddWithValue("@FREQ", q.FREQ)
                    cmd.Parameters.AddWithValue("@FREQ_RX", q.FREQ_RX)
                    cmd.Parameters.AddWithValue("@BAND", q.BAND)
                    cmd.Parameters.AddWithValue("@BAND_RX", q.BAND_RX)
                    cmd.Parameters.AddWithValue("@MODE", q.MODE)
                    cmd.Parameters.AddWithValue("@RST_RCVD", q.RST_RCVD)
                    cmd.Parameters.AddWithValue("@RST_SENT", q.RST_SENT)
                    cmd.Parameters.AddWithValue("@NAME", q.NAME)
                    cmd.Parameters.AddWithValue("@QTH", q.QTH)
                    cmd.Parameters.AddWithValue("@COMMENT", q.COMMENT)
                    cmd.Parameters.AddWithValue("@ANT_AZ", q.ANT_AZ)
                    cmd.Parameters.AddWithValue("@ID", q.ID)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            RaiseEvent QSOUpdated(q.ID)

        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.UpdateQSO() error: {ex.Message}", 2)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by id without raising an event; an id with no row deletes nothing and is not
    ''' reported.
    ''' </summary>
    Public Sub DeleteQSO(id As Long)
        Try
            Using conn As New SQLiteConnection(connectionString)
                conn.Open()
                Using cmd As New SQLiteCommand("DELETE FROM adif_log WHERE id=@id", conn)
                    cmd.Parameters.AddWithValue("@id", id)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.DeleteQSO() error: {ex.Message}", 2)
        End Try
    End Sub


    ''' <summary>
    ''' Updates a single column named by either a property name or a column name. The name is
    ''' wrapped in brackets with any ']' doubled, so it is always read as an identifier; a name
    ''' matching no column makes SQLite fail and the error is only logged.
    ''' </summary>
    Public Sub UpdateQSOField(id As Long, fieldName As String, newValue As Object)
        Try
            Dim colName = MapPropertyToColumn(fieldName)

            Using conn As New SQLiteConnection(connectionString)
                conn.Open()

                Dim mayAffectCountry As Boolean
                ' Only CALL and QSO_DATE affect the stored country data, so only edits to them may
                ' clear DXCC, COUNTRY and COUNTRY_SOURCE.
                mayAffectCountry = String.Equals(colName, "CALL", StringComparison.OrdinalIgnoreCase) OrElse
                    String.Equals(colName, "QSO_DATE", StringComparison.OrdinalIgnoreCase)

                Dim sql = $"UPDATE adif_log SET [{colName.Replace("]", "]]")}] = @val"
                If mayAffectCountry Then
                    ' As in UpdateQSO, the CASE compares the old stored value with @val: setting
                    ' CALL from dl1abc to DL1ABC keeps the country fields, any other callsign
                    ' clears them. QSO_DATE is compared exactly, so @val must be in the stored
                    ' yyyyMMdd text form to count as unchanged.
                    Dim matchClause = If(colName.Equals("CALL", StringComparison.OrdinalIgnoreCase), "UPPER(CALL)=UPPER(@val)", "QSO_DATE=@val")
                    sql &= ", DXCC=CASE WHEN " & matchClause & " THEN DXCC ELSE NULL END," &
                           " COUNTRY=CASE WHEN " & matchClause & " THEN COUNTRY ELSE NULL END," &
                           " COUNTRY_SOURCE=CASE WHEN " & matchClause & " THEN COUNTRY_SOURCE ELSE NULL END"
                End If
                sql &= " WHERE id=@id"

                Using cmd As New SQLiteCommand(sql, conn)
                    ' newValue is bound as given, so its .NET type decides the SQLite storage type
                    ' of the value.
                    cmd.Parameters.AddWithValue("@val", newValue)
                    cmd.Parameters.AddWithValue("@id", id)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Logger.WriteDebug($"SQLiteLogger.UpdateQSOField(): Updated {colName} for ID={id}", 4)
        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.UpdateQSOField() error: {ex.Message}", 2)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a contact from a late-bound object whose members (Callsign, DateStartAdif,
    ''' TXFreqAdif and the rest) are resolved at run time; a missing member throws inside the task
    ''' and is logged by the catch below. INSERT OR IGNORE drops a row whose GUID already exists
    ''' instead of failing. The work runs on a thread-pool thread, so QSOInserted handlers are
    ''' called on that thread and have to marshal any UI access themselves.
    ''' </summary>
    Public Async Function WriteQSOToSQLiteAsync(logDataNew As Object, Optional stationCallsign As String = Nothing) As Task
        Logger.WriteDebug("SQLiteLogger.WriteQSOToSQLiteAsync: START", 1)

        Try
            Await Task.Run(Sub()
                               Using conn As New SQLiteConnection(connectionString)
                                   conn.Open()
                                   Using cmd As New SQLiteCommand("
                                       INSERT OR IGNORE INTO adif_log
                                       (CALL, QSO_DATE, TIME_ON, FREQ, FREQ_RX, BAND, BAND_RX, MODE, 
                                        RST_RCVD, RST_SENT, NAME, QTH, STATION_CALLSIGN, COMMENT, ANT_AZ, GUID, CREATED_UTC,SRC, DXCC, COUNTRY, COUNTRY_SOURCE)
                                       VALUES
                                       (@CALL, @QSO_DATE, @TIME_ON, @FREQ, @FREQ_RX, @BAND, @BAND_RX, @MODE,
                                        @RST_RCVD, @RST_SENT, @NAME, @QTH, @STATION_CALLSIGN, @COMMENT, @ANT_AZ, @GUID, @CREATED_UTC, @SRC, @DXCC, @COUNTRY, @COUNTRY_SOURCE);", conn)

                                       cmd.Parameters.AddWithValue("@CALL", logDataNew.Callsign)
                                       cmd.Parameters.AddWithValue("@QSO_DATE", logDataNew.DateStartAdif)
                                       cmd.Parameters.AddWithValue("@TIME_ON", logDataNew.TimeStartAdif)
                                       ' Frequencies are stored with '.' as decimal separator so
                                       ' ParseDoubleSafe, which uses the invariant culture, can
                                       ' read them back; "14,074" is stored as "14.074".
                                       cmd.Parameters.AddWithValue("@FREQ", logDataNew.TXFreqAdif.Replace(",", "."))
                                       cmd.Parameters.AddWithValue("@FREQ_RX", logDataNew.RXFreqAdif.Replace(",", "."))
                                       cmd.Parameters.AddWithValue("@BAND", logDataNew.Band)
                                       cmd.Parameters.AddWithValue("@BAND_RX", logDataNew.BandRX)
                                       cmd.Parameters.AddWithValue("@MODE", logDataNew.Mode)
                                       cmd.Parameters.AddWithValue("@RST_RCVD", logDataNew.RSTRec)
                                       cmd.Parameters.AddWithValue("@RST_SENT", logDataNew.RSTSent)
                                       cmd.Parameters.AddWithValue("@NAME", logDataNew.Name)
                                       cmd.Parameters.AddWithValue("@QTH", logDataNew.QTH)
                                       ' An explicit stationCallsign, as captured by
                                       ' WriteQSOToSQLiteNonBlocking, wins; otherwise
                                       ' Form1.myCallsign is read here on the background thread.
                                       cmd.Parameters.AddWithValue("@STATION_CALLSIGN", If(stationCallsign, Form1.myCallsign))
                                       cmd.Parameters.AddWithValue("@COMMENT", logDataNew.Comment)
                                       cmd.Parameters.AddWithValue("@ANT_AZ", logDataNew.AntAZ)
                                       cmd.Parameters.AddWithValue("@GUID", logDataNew.GUID)
                                       ' CREATED_UTC is written as UTC year-month-day and 24-hour
                                       ' time in text, which sorts chronologically as a string.
                                       cmd.Parameters.AddWithValue("@CREATED_UTC", DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss"))
                                       cmd.Parameters.AddWithValue("@SRC", "RealTime")
                                       cmd.Parameters.AddWithValue("@DXCC", If(String.IsNullOrWhiteSpace(logDataNew.DXCC), DBNull.Value, logDataNew.DXCC))
                                       cmd.Parameters.AddWithValue("@COUNTRY", logDataNew.COUNTRY)
                                       cmd.Parameters.AddWithValue("@COUNTRY_SOURCE", logDataNew.CountrySource)
                                       cmd.ExecuteNonQuery()
                                   End Using

                                   Using cmdId = New SQLiteCommand("SELECT last_insert_rowid();", conn)
                                       Dim newId As Long = Convert.ToInt64(cmdId.ExecuteScalar())
                                       Logger.WriteDebug($"SQLiteLogger: QSOInserted({logDataNew.Callsign}, {newId})", 4)
                                       ' When INSERT OR IGNORE skips a duplicate GUID, nothing has
                                       ' been inserted on this fresh connection, so
                                       ' last_insert_rowid returns 0 and no event is raised; a
                                       ' positive id means a row was really added.
                                       If newId > 0 Then
                                           Logger.WriteDebug($"SQLiteLogger.WriteQSOToSQLiteAsync: QSO inserted ({logDataNew.Callsign})", 1)
                                           RaiseEvent QSOInserted(logDataNew.Callsign, newId)
                                           Logger.WriteDebug("SQLiteLogger.WriteQSOToSQLiteAsync: Event QSOInserted raised", 1)
                                       End If
                                   End Using
                               End Using
                           End Sub)
            ' Reached once the task finishes, including when the insert was ignored as a
            ' duplicate.
            Logger.WriteDebug("SQLiteLogger.WriteQSOToSQLiteAsync: QSO inserted (" & logDataNew.Callsign & ")", 1)
        Catch ex As Exception
            Logger.WriteDebug("SQLiteLogger.WriteQSOToSQLiteAsync: " & ex.Message, 2)
        End Try
    End Function

    ''' <summary>
    ''' Imports one ADIF file in a single transaction and returns counts of imported, skipped and
    ''' failed records. A record is skipped when empty, lacking CALL or QSO_DATE, logged by another
    ''' station, or carrying a GUID already in the table or earlier in the same file; an exception
    ''' on one record counts as an error without stopping the rest. logAction, if given, receives
    ''' progress and summary lines with a display colour. No QSOInserted events are raised for
    ''' imported rows.
    ''' </summary>
    Public Async Function ImportSingleAdiFileAsync(filePath As String,
                                               moveAfterImport As Boolean,
                                               Optional logAction As Action(Of String, Color) = Nothing
                                              ) As Task(Of (Imported As Integer, Skipped As Integer, Errors As Integer))

        Dim imported = 0
        Dim skipped = 0
        Dim errors = 0
        Dim total = 0

        Dim skippedEntries As New List(Of String)
        Dim errorEntries As New List(Of String)

        Try
            ' ----------------------------------------------------
            ' Basic file validation
            ' ----------------------------------------------------
            If String.IsNullOrWhiteSpace(filePath) OrElse Not IO.File.Exists(filePath) Then
                Logger.WriteDebug($"ImportSingleAdiFileAsync: invalid file '{filePath}'", 2)
                ' A missing file counts as one error and an empty file below as one skipped
                ' record; neither touches the database.
                Return (0, 0, 1)
            End If

            ' ----------------------------------------------------
            ' Read ADIF content
            ' ----------------------------------------------------
            Dim adifText As String
            Using sr As New StreamReader(filePath, Encoding.UTF8)
                adifText = Await sr.ReadToEndAsync()
            End Using

            If String.IsNullOrWhiteSpace(adifText) Then
                Logger.WriteDebug($"ImportSingleAdiFileAsync: {filePath} empty", 2)
                Return (0, 1, 0)
            End If

            ' ----------------------------------------------------
            ' Parse ADIF records
            ' ----------------------------------------------------
            Dim entries = AdifRecordReader.ReadRecords(adifText).ToArray()
            logAction?.Invoke($"Found {entries.Length} entries in {IO.Path.GetFileName(filePath)}", Color.Cyan)
            Logger.WriteDebug($"ImportSingleAdiFileAsync: Found {entries.Length} entries")

            ' ----------------------------------------------------
            ' Database insertion
            ' ----------------------------------------------------
            Using conn As New SQLiteConnection(connectionString)
                conn.Open()

                ' These settings apply to this connection only and reduce disk syncing and
                ' journal-file writes during the bulk insert.
                Using pragmaCmd As New SQLiteCommand("PRAGMA synchronous=OFF; PRAGMA journal_mode=MEMORY;", conn)
                    pragmaCmd.ExecuteNonQuery()
                End Using

                ' Preload known GUIDs for duplicate detection (case-insensitive set)
                Dim knownGuids As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

                ' Loading every existing GUID once turns each duplicate check into a set lookup
                ' instead of a query. GUID<>'' also excludes NULL GUIDs, since a comparison with
                ' NULL is not true.
                Using preload As New SQLiteCommand("SELECT GUID FROM adif_log WHERE GUID<>'';", conn)
                    Using r = preload.ExecuteReader()
                        While r.Read()
                            knownGuids.Add(r.GetString(0))
                        End While
                    End Using
                End Using

                Logger.WriteDebug($"ImportSingleAdiFileAsync: Known GUIDs preloaded: {knownGuids.Count}")

                ' All inserts share one transaction, far faster in SQLite than committing each
                ' row; if an exception leaves this block before Commit, disposing the transaction
                ' rolls every inserted row back.
                Using tx = conn.BeginTransaction()
                    Using cmd As New SQLiteCommand("
                INSERT INTO adif_log
                (CALL, QSO_DATE, TIME_ON, FREQ, FREQ_RX, BAND, BAND_RX, MODE,
                 RST_RCVD, RST_SENT, NAME, QTH, STATION_CALLSIGN, COMMENT, ANT_AZ, GUID, CREATED_UTC, SRC, DXCC, COUNTRY, COUNTRY_SOURCE)
                VALUES
                (@CALL, @QSO_DATE, @TIME_ON, @FREQ, @FREQ_RX, @BAND, @BAND_RX, @MODE,
                 @RST_RCVD, @RST_SENT, @NAME, @QTH, @STATION_CALLSIGN, @COMMENT, @ANT_AZ, @GUID, @CREATED_UTC, @SRC, @DXCC, @COUNTRY, @COUNTRY_SOURCE)", conn, tx)

                        ' Pre-create parameters
                        For Each p In {
                        "@CALL", "@QSO_DATE", "@TIME_ON", "@FREQ", "@FREQ_RX", "@BAND", "@BAND_RX", "@MODE",
                        "@RST_RCVD", "@RST_SENT", "@NAME", "@QTH", "@STATION_CALLSIGN", "@COMMENT", "@ANT_AZ", "@GUID", "@CREATED_UTC", "@SRC",
                        "@DXCC", "@COUNTRY", "@COUNTRY_SOURCE"
                    }
                            cmd.Parameters.Add(New SQLiteParameter(p))
                        Next
                        ' Parameters are created and the statement prepared once; each record then
                        ' only overwrites the parameter values and re-executes.
                        cmd.Prepare()

                        ' ----------------------------------------------------
                        ' Process each ADIF record
                        ' ----------------------------------------------------
                        For Each f In entries
                            ' total counts every record, skipped and failed ones included, so the
                            ' "#n" labels and the progress message at each multiple of 500 refer
                            ' to the position in the file.
                            total += 1

                            Try
                                ' skip empty/invalid QSOs
                                If f.Count = 0 Then
                                    skipped += 1
                                    skippedEntries.Add($"Empty/non-QSO entry #{total}")
                                    Continue For
                                End If

                                ' ADIF → record (schema mapped)
                                Dim qd = New With {
                                .Callsign = GetAdifValue(f, "CALL"),
                                .DateStartAdif = GetAdifValue(f, "QSO_DATE"),
                                .TimeStartAdif = GetAdifValue(f, "TIME_ON"),
                                .TXFreqAdif = GetAdifValue(f, "FREQ"),
                                .RXFreqAdif = GetAdifValue(f, "FREQ_RX"),
                                .Band = GetAdifValue(f, "BAND"),
                                .BandRX = GetAdifValue(f, "BAND_RX"),
                                .Mode = GetAdifValue(f, "MODE"),
                                .RSTRec = GetAdifValue(f, "RST_RCVD"),
                                .RSTSent = GetAdifValue(f, "RST_SENT"),
                                .Name = GetAdifValue(f, "NAME"),
                                .QTH = GetAdifValue(f, "QTH"),
                                .DXCC = GetAdifValue(f, "DXCC"),
                                .Country = GetAdifValue(f, "COUNTRY"),
                                .Comment = GetAdifValue(f, "COMMENT"),
                                .AntAZ = GetAdifValue(f, "ANT_AZ"),
                                .GUID = GetAdifValue(f, "GUID"),
                                .Station = GetAdifValue(f, "STATION_CALLSIGN")
                                }


                                ' Mandatory fields
                                If String.IsNullOrEmpty(qd.Callsign) OrElse
                               String.IsNullOrEmpty(qd.DateStartAdif) Then
                                    ' A record missing CALL or QSO_DATE is counted as skipped, not
                                    ' as an error.
                                    skipped += 1
                                    skippedEntries.Add($"missing CALL/DATE in entry #{total}")
                                    Continue For
                                End If

                                ' Station filter
                                If Not String.IsNullOrEmpty(qd.Station) AndAlso
                               Not String.Equals(qd.Station, Form1.myCallsign, StringComparison.OrdinalIgnoreCase) Then
                                    ' A record naming a different STATION_CALLSIGN, compared
                                    ' ignoring case, is skipped as foreign; one with no station
                                    ' field is accepted and stored under Form1.myCallsign.
                                    skipped += 1
                                    skippedEntries.Add($"foreign QSO {qd.Callsign}/{qd.Station}")
                                    Continue For
                                End If

                                ' Generate GUID if empty
                                Dim guid = If(
                               String.IsNullOrEmpty(qd.GUID),
                               helper.GetMD5Hash($"{qd.Callsign}{qd.DateStartAdif}{qd.TimeStartAdif}{qd.TXFreqAdif}"),
                               qd.GUID
                           )

                                ' Records without a GUID use an MD5 hash of callsign, date, time
                                ' and frequency joined without separators, so the same contact
                                ' imported again from a GUID-less file produces the same value and
                                ' is skipped here.
                                If knownGuids.Contains(guid) Then
                                    skipped += 1
                                    skippedEntries.Add($"duplicate {qd.Callsign} {qd.DateStartAdif} {qd.TimeStartAdif}")
                                    Continue For
                                End If
                                ' Adding the GUID before the insert also catches repeats inside
                                ' the same file, since a later record with that GUID is then found
                                ' in the set.
                                knownGuids.Add(guid)


                                ' --------------- INSERT HERE ---------------
                                cmd.Parameters("@CALL").Value = qd.Callsign
                                cmd.Parameters("@QSO_DATE").Value = qd.DateStartAdif
                                cmd.Parameters("@TIME_ON").Value = qd.TimeStartAdif
                                cmd.Parameters("@FREQ").Value = qd.TXFreqAdif.Replace(",", ".")
                                cmd.Parameters("@FREQ_RX").Value = qd.RXFreqAdif.Replace(",", ".")
                                cmd.Parameters("@BAND").Value = qd.Band
                                cmd.Parameters("@BAND_RX").Value = qd.BandRX
                                cmd.Parameters("@MODE").Value = qd.Mode
                                cmd.Parameters("@RST_RCVD").Value = qd.RSTRec
                                cmd.Parameters("@RST_SENT").Value = qd.RSTSent
                                cmd.Parameters("@NAME").Value = qd.Name
                                cmd.Parameters("@QTH").Value = qd.QTH
                                ' The station column always takes the current Form1.myCallsign,
                                ' which after the filter above equals the record's own station
                                ' field whenever that field is present, apart from case.
                                cmd.Parameters("@STATION_CALLSIGN").Value = Form1.myCallsign
                                cmd.Parameters("@COMMENT").Value = qd.Comment
                                cmd.Parameters("@ANT_AZ").Value = qd.AntAZ
                                cmd.Parameters("@GUID").Value = guid
                                cmd.Parameters("@CREATED_UTC").Value = DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss")
                                ' SRC records the full path of the imported file, where the live
                                ' writer stores "RealTime".
                                cmd.Parameters("@SRC").Value = filePath
                                ' Empty DXCC text becomes NULL; COUNTRY_SOURCE is set to "ADIF"
                                ' when the file supplied a DXCC or a country, and to empty text
                                ' otherwise.
                                cmd.Parameters("@DXCC").Value = If(qd.DXCC <> "", qd.DXCC, DBNull.Value)
                                cmd.Parameters("@COUNTRY").Value = qd.Country
                                cmd.Parameters("@COUNTRY_SOURCE").Value = If(qd.DXCC <> "" OrElse qd.Country <> "", "ADIF", "")

                                cmd.ExecuteNonQuery()
                                imported += 1

                                If total Mod 500 = 0 Then
                                    logAction?.Invoke($"Import running... {total} QSOs", Color.LightGray)
                                End If

                            Catch exRow As Exception
                                ' The failing record is counted and listed, and the loop goes on
                                ' with the next record inside the same transaction.
                                errors += 1
                                errorEntries.Add($"#{total}: {exRow.Message}")
                                Logger.WriteDebug($"ImportSingleAdiFileAsync: entry #{total} error {exRow.Message}", 2)
                            End Try
                        Next

                        ' Commit happens once, after every record has been tried.
                        tx.Commit()
                    End Using
                End Using
            End Using

            ' ----------------------------------------------------
            ' Move ADI file after import
            ' ----------------------------------------------------
            If moveAfterImport AndAlso imported > 0 Then
                ' The file is moved only when at least one record was imported, so a file holding
                ' nothing but duplicates stays in place. It goes to an "Imported Adifs" folder
                ' under the application's base directory, replacing a file of the same name there;
                ' a failed move adds one error and leaves the file where it was.
                Try
                    Dim dir = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Imported Adifs")
                    If Not IO.Directory.Exists(dir) Then IO.Directory.CreateDirectory(dir)
                    Dim target = IO.Path.Combine(dir, IO.Path.GetFileName(filePath))
                    If IO.File.Exists(target) Then IO.File.Delete(target)
                    IO.File.Move(filePath, target)
                Catch exMove As Exception
                    errors += 1
                    errorEntries.Add($"move error: {exMove.Message}")
                End Try
            End If

            Logger.WriteDebug($"ImportSingleAdiFileAsync: done {imported} imported, {skipped} skipped, {errors} errors", 1)
            ' Imported, skipped and errors normally sum to total; a move error adds one more error
            ' beyond that sum.
            logAction?.Invoke($"--- Import finished: Imported={imported}, Skipped={skipped}, Errors={errors}, Total={total} ---", Color.LightBlue)

            ' ----------------------------------------------------
            ' Print skipped entries summary
            ' ----------------------------------------------------
            If skippedEntries.Count > 0 Then
                ' Only the first 30 skipped lines are listed, and below only the first 10 errors,
                ' each followed by a count of those left out.
                logAction?.Invoke($"Skipped {skippedEntries.Count} QSOs:", Color.Orange)
                For Each line In skippedEntries.Take(30)
                    logAction?.Invoke("  " & line, Color.DarkOrange)
                Next
                If skippedEntries.Count > 30 Then
                    logAction?.Invoke($"  ... ({skippedEntries.Count - 30} more not shown)", Color.Gray)
                End If
            End If

            ' ----------------------------------------------------
            ' Print error summary
            ' ----------------------------------------------------
            If errorEntries.Count > 0 Then
                logAction?.Invoke($"Errors ({errorEntries.Count}):", Color.Red)
                For Each line In errorEntries.Take(10)
                    logAction?.Invoke("  " & line, Color.Red)
                Next
                If errorEntries.Count > 10 Then
                    logAction?.Invoke($"  ... ({errorEntries.Count - 10} more not shown)", Color.Gray)
                End If
            End If

        Catch ex As Exception
            ' A fatal error adds one to errors, and the counts reached up to that point are still
            ' returned.
            errors += 1
            Logger.WriteDebug($"ImportSingleAdiFileAsync: fatal {ex.Message}", 2)
            logAction?.Invoke($"Fatal error: {ex.Message}", Color.Red)
        End Try

        Return (imported, skipped, errors)
    End Function


End Class
