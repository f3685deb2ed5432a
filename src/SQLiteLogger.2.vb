Imports System.Data.SQLite
Imports System.IO
Imports System.Drawing
Imports System.Text.RegularExpressions

Public Class SQLiteLogger

    Private ReadOnly dbPath As String
    Private ReadOnly connectionString As String

    ' Events
    Public Event QSOInserted(qsoCall As String, newId As Long)
    Public Event QSOUpdated(id As Long)

    ' PropertyName (QSOEntry) → DB column name (adif_log)
    Private Shared ReadOnly PropertyMap As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"CALLSIGN", "CALL"},
            {"RSTREC", "RST_RCVD"},
            {"RSTSENT", "RST_SENT"},
            {"DATESTARTADIF", "QSO_DATE"},
            {"TIMESTARTADIF", "TIME_ON"},
            {"STATIONCALLSIGN", "STATION_CALLSIGN"}
        }

    ' Columns of adif_log that may be updated by name
    Private Shared ReadOnly AllowedColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "CALL", "QSO_DATE", "TIME_ON", "FREQ", "FREQ_RX", "BAND", "BAND_RX", "MODE",
            "RST_RCVD", "RST_SENT", "NAME", "QTH", "STATION_CALLSIGN", "COMMENT", "ANT_AZ",
            "GUID", "CREATED_UTC", "SRC"
        }

    Public Sub New()
        ' DB path in the EXE directory
        dbPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "twigger-log.sqlite")
        ' The database lives next to the executable, so the process needs write access to that
        ' directory.
        connectionString = $"Data Source={dbPath};Version=3;"

        ' Create file if necessary
        If Not File.Exists(dbPath) Then
            SQLiteConnection.CreateFile(dbPath)
            Logger.WriteDebug("SQLiteLogger.New: Database created at " & dbPath, 1)
        Else
            Logger.WriteDebug("SQLiteLogger.New: Database already exists " & dbPath, 1)
        End If

        ' This runs on every construction, so the table exists before any other method uses the
        ' connection.
        EnsureSchema()
    End Sub

    ' Create the table if it doesn't exist
    Private Sub EnsureSchema()
        Using conn As New SQLiteConnection(connectionString)
            conn.Open()
            ' IF NOT EXISTS makes this a no-op on an existing file, so column changes made here
            ' never reach an existing database. GUID is UNIQUE: several NULL GUIDs may coexist,
            ' but identical strings, including empty ones, conflict.
            Using cmd As New SQLiteCommand("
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
                );", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Logger.WriteDebug("SQLiteLogger.EnsureSchema: Table adif_log ensured", 1)
    End Sub

    ' Converts an object property name into the corresponding DB column
    Private Function MapPropertyToColumn(propName As String) As String
        ' Names without a mapping pass through unchanged. UpdateQSOField then accepts them only if
        ' they are listed in AllowedColumns.
        If PropertyMap.ContainsKey(propName) Then
            Return PropertyMap(propName)
        Else
            ' Fallback: treat as same column name
            Return propName
        End If
    End Function

    ' Non-blocking wrapper for QSO insertion
    Public Sub WriteQSOToSQLiteNonBlocking(logDataNew As Object)
        Logger.WriteDebug("SQLiteLogger.WriteQSOToSQLiteNonBlocking: START", 0)
        ' Fire and forget: the caller gets no completion signal and no exception. Failures only
        ' reach the debug log.
        Task.Run(Async Function()
                     Try
                         Await WriteQSOToSQLiteAsync(logDataNew)
                     Catch ex As Exception
                         Logger.WriteDebug("SQLiteLogger.WriteQSOToSQLiteNonBlocking: " & ex.Message, 2)
                     End Try
                 End Function)
    End Sub

    ' Helper method to extract ADIF values with regex
    Private Function GetAdifValue(entry As String, fieldName As String) As String
        ' The tag name must be followed directly by a colon, so "FREQ" never matches "<FREQ_RX:".
        ' The value runs up to the next '<' and ignores the declared length. For example,
        ' "<FREQ:6>14.074 <MODE:3>FT8" gives "14.074".
        Dim pattern = $"<{fieldName}:[^>]*>([^<]*)"
        Dim match = System.Text.RegularExpressions.Regex.Match(entry, pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If match.Success Then
            Return match.Groups(1).Value.Trim()
        End If
        Return String.Empty
    End Function

    ' Load all QSOs from the database as a List of QSOEntry
    Public Function LoadAllQSOs_List(Optional maxRows As Integer = 0) As List(Of QSOEntry)
        Dim result As New List(Of QSOEntry)

        ' This method never throws. On an error it returns the rows read so far, possibly none.
        Try
            Using conn As New SQLiteConnection(connectionString)
                conn.Open()

                ' Sorting compares text, so the order is chronological only when dates are stored
                ' as yyyyMMdd and times as fixed-width HHmmss. A maxRows of zero or less loads
                ' every row.
                Dim sql As String = "SELECT * FROM adif_log ORDER BY QSO_DATE DESC, TIME_ON DESC"
                If maxRows > 0 Then sql &= $" LIMIT {maxRows}"

                Using cmd As New SQLiteCommand(sql, conn)
                    Using rdr = cmd.ExecuteReader()
                        While rdr.Read()
                            Dim q As New QSOEntry With {
                            .ID = CLng(rdr("id")),
                            .Callsign = rdr("CALL").ToString(),
                            .QSO_DATE = ParseDateSafe(rdr("QSO_DATE")),
                            .TIME_ON = ParseTimeSafe(rdr("TIME_ON")),
                            .FREQ = ParseDoubleSafe(rdr("FREQ")),
                            .FREQ_RX = ParseDoubleSafe(rdr("FREQ_RX")),
                            .BAND = rdr("BAND").ToString(),
                            .BAND_RX = rdr("BAND_RX").ToString(),
                            .MODE = rdr("MODE").ToString(),
                            .RST_RCVD = rdr("RST_RCVD").ToString(),
                            .RST_SENT = rdr("RST_SENT").ToString(),
                            .NAME = rdr("NAME").ToString(),
                            .QTH = rdr("QTH").ToString(),
                            .COMMENT = rdr("COMMENT").ToString(),
                            .STATION_CALLSIGN = rdr("STATION_CALLSIGN").ToString(),
                            .ANT_AZ = rdr("ANT_AZ").ToString(),
                            .GUID = rdr("GUID").ToString(),
                            .SRC = rdr("SRC").ToString(),
                            .CREATED_UTC = rdr("CREATED_UTC").ToString()
                        }
                            result.Add(q)
                        End While
                    End Using
                End Using
            End Using

            Logger.WriteDebug($"SQLiteLogger.LoadAllQSOs_List(): Loaded {result.Count} QSOs", 0)
        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.LoadAllQSOs_List() error: {ex.Message}", 2)
        End Try

        Return result
    End Function

    ' === Type-safe conversions from DB object to .NET types ===

    Private Function ParseDateSafe(val As Object) As Date?
        If val Is Nothing OrElse IsDBNull(val) Then Return Nothing

        Dim s As String = val.ToString().Trim()

        ' Case 1: YYYYMMDD
        If s.Length = 8 AndAlso IsNumeric(s) Then
            Return Date.ParseExact(s, "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
        End If

        ' Case 2: Standard .NET
        Dim d As Date
        If Date.TryParse(s, d) Then
            Return d
        End If

        Return Nothing
    End Function

    Private Function ParseTimeSafe(val As Object) As TimeSpan?
        Try
            If val Is Nothing OrElse IsDBNull(val) Then Return Nothing
            Dim s As String = val.ToString().Trim()

            If String.IsNullOrEmpty(s) Then Return Nothing

            ' If only digits: fill out
            If s.All(AddressOf Char.IsDigit) Then
                If s.Length < 6 Then s = s.PadLeft(6, "0"c)

                Dim hh As Integer = Integer.Parse(s.Substring(0, 2))
                Dim mm As Integer = Integer.Parse(s.Substring(2, 2))
                Dim ss As Integer = Integer.Parse(s.Substring(4, 2))

                Return New TimeSpan(hh, mm, ss)
            End If

            ' Standard case: HH:mm:ss or HH:mm
            Dim t As TimeSpan
            If TimeSpan.TryParse(s, t) Then
                Return t
            End If

            Return Nothing
        Catch ex As Exception
            Logger.WriteDebug($"ParseTimeSafe(): invalid time value '{val}'", 3)
            Return Nothing
        End Try
    End Function

    Private Function ParseDoubleSafe(val As Object) As Double?
        If val Is Nothing OrElse IsDBNull(val) Then Return Nothing
        Dim s As String = val.ToString().Trim()
        If String.IsNullOrEmpty(s) Then Return Nothing

        Dim d As Double
        ' The invariant culture requires a dot as decimal separator; this is why writers turn
        ' "14,074" into "14.074" before storing.
        If Double.TryParse(s, Globalization.NumberStyles.Float,
                       Globalization.CultureInfo.InvariantCulture, d) Then
            Return d
        Else
            Logger.WriteDebug($"ParseDoubleSafe(): cannot parse '{s}'", 3)
            Return Nothing
        End If
    End Function

    Public Function GetTotalQsoCount() As Integer
        Try
            Using conn As New SQLiteConnection(connectionString)
                conn.Open()
                Using cmd As New SQLiteCommand("SELECT COUNT(*) FROM adif_log;", conn)
                    ' Returns 0 on error as well, which cannot be told apart from an empty log.
                    Return Convert.ToInt32(cmd.ExecuteScalar())
                End Using
            End Using
        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.GetTotalQsoCount() error: {ex.Message}", 2)
            Return 0
        End Try
    End Function

    ' Load the QSOs newer than lastId from the database
    Public Function LoadNewQSOs(lastId As Long) As DataTable
        Dim dt As New DataTable()
        Try
            ' AUTOINCREMENT never reuses an id, even after deletes. A caller passing the highest
            ' id it has seen therefore receives only rows added since. SRC and CREATED_UTC are not
            ' returned.
            Dim sql As String =
            "SELECT id, CALL, QSO_DATE, TIME_ON, FREQ, BAND, MODE, NAME, COMMENT, QTH, RST_RCVD, RST_SENT, FREQ_RX, BAND_RX, STATION_CALLSIGN, GUID, ANT_AZ " &
            "FROM adif_log WHERE id > @LastId ORDER BY id ASC"

            Using conn As New SQLiteConnection(connectionString)
                conn.Open()
                Using cmd As New SQLiteCommand(sql, conn)
                    cmd.Parameters.AddWithValue("@LastId", lastId)
                    Using da As New SQLiteDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Logger.WriteDebug($"SQLiteLogger.LoadNewQSOs(): Loaded {dt.Rows.Count} new QSOs (id>{lastId})", 0)
        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.LoadNewQSOs() error: {ex.Message}", 2)
        End Try
        Return dt
    End Function

    ' Insert a single QSO entry into the database
    Public Sub InsertQSO(q As QSOEntry)
        Try
            Using conn As New SQLiteConnection(connectionString)
                conn.Open()
                ' This is a plain INSERT. A GUID already in the table violates UNIQUE; the error
                ' is logged and no event is raised.
                Using cmd As New SQLiteCommand("
                INSERT INTO adif_log
                (CALL, QSO_DATE, TIME_ON, FREQ, FREQ_RX, BAND, BAND_RX, MODE,
                 RST_RCVD, RST_SENT, NAME, QTH, STATION_CALLSIGN, COMMENT, ANT_AZ, GUID, CREATED_UTC, SRC)
                VALUES
                (@CALL, @QSO_DATE, @TIME_ON, @FREQ, @FREQ_RX, @BAND, @BAND_RX, @MODE,
                 @RST_RCVD, @RST_SENT, @NAME, @QTH, @STATION_CALLSIGN, @COMMENT, @ANT_AZ, @GUID, @CREATED_UTC, @SRC)", conn)

                    cmd.Parameters.AddWithValue("@CALL", q.Callsign)
                    cmd.Parameters.AddWithValue("@QSO_DATE", q.QSO_DATE)
                    cmd.Parameters.AddWithValue("@TIME_ON", q.TIME_ON)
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

                    cmd.ExecuteNonQuery()
                End Using

                ' Get new record ID
                Dim newId As Long
                Using cmdId As New SQLiteCommand("SELECT last_insert_rowid();", conn)
                    newId = Convert.ToInt64(cmdId.ExecuteScalar())
                    RaiseEvent QSOInserted(q.Callsign, newId)
                End Using
            End Using
        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.InsertQSO() error: {ex.Message}", 2)
        End Try
    End Sub

    ' Update an existing QSO entry in the database
    Public Sub UpdateQSO(q As QSOEntry)
        Try
            Using conn As New SQLiteConnection(connectionString)
                conn.Open()
                ' STATION_CALLSIGN, GUID, CREATED_UTC and SRC are not changed here; they keep
                ' their insert-time values.
                Using cmd As New SQLiteCommand("
                UPDATE adif_log SET
                    CALL=@CALL, QSO_DATE=@QSO_DATE, TIME_ON=@TIME_ON, FREQ=@FREQ, FREQ_RX=@FREQ_RX,
                    BAND=@BAND, BAND_RX=@BAND_RX, MODE=@MODE, RST_RCVD=@RST_RCVD, RST_SENT=@RST_SENT,
                    NAME=@NAME, QTH=@QTH, COMMENT=@COMMENT, ANT_AZ=@ANT_AZ
                WHERE id=@ID", conn)

                    cmd.Parameters.AddWithValue("@CALL", q.Callsign)
                    ' Date and time are written in the digit forms that ParseDateSafe and
                    ' ParseTimeSafe read first.
                    cmd.Parameters.AddWithValue("@QSO_DATE", If(q.QSO_DATE.HasValue,
                                                q.QSO_DATE.Value.ToString("yyyyMMdd",
                                                System.Globalization.CultureInfo.InvariantCulture), DBNull.Value))
                    cmd.Parameters.AddWithValue("@TIME_ON", If(q.TIME_ON.HasValue,
                                                q.TIME_ON.Value.ToString("hhmmss",
                                                System.Globalization.CultureInfo.InvariantCulture), DBNull.Value))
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
            ' The event is raised even when no row has this id, since the affected row count is
            ' not checked.
            RaiseEvent QSOUpdated(q.ID)
        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.UpdateQSO() error: {ex.Message}", 2)
        End Try
    End Sub

    ' Delete a QSO entry by its ID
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

    ' Update a specific field in a QSO entry ------
    Public Sub UpdateQSOField(id As Long, fieldName As String, newValue As Object)
        Try
            ' A Nothing fieldName makes the dictionary lookup throw; that case ends in the catch
            ' below.
            Dim dbColumn = MapPropertyToColumn(fieldName)
            If dbColumn Is Nothing OrElse Not AllowedColumns.Contains(dbColumn) Then
                Logger.WriteDebug($"SQLiteLogger.UpdateQSOField() error: unknown column '{dbColumn}'", 2)
                Exit Sub
            End If

            Using conn As New SQLiteConnection(connectionString)
                conn.Open()
                ' The column name is placed into the SQL text, so only names that passed the
                ' AllowedColumns check get here. The value always goes in as a parameter.
                ' AllowedColumns has no "id", so the key cannot be changed this way.
                Dim sql = $"UPDATE adif_log SET {dbColumn} = @val WHERE id = @id"
                Using cmd As New SQLiteCommand(sql, conn)
                    cmd.Parameters.AddWithValue("@val", newValue)
                    cmd.Parameters.AddWithValue("@id", id)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Logger.WriteDebug($"SQLiteLogger.UpdateQSOField(): Updated {dbColumn} for ID={id}", 4)
        Catch ex As Exception
            Logger.WriteDebug($"SQLiteLogger.UpdateQSOField() error: {ex.Message}", 2)
        End Try
    End Sub


    Public Async Function WriteQSOToSQLiteAsync(logDataNew As Object) As Task
        Logger.WriteDebug("SQLiteLogger.WriteQSOToSQLiteAsync: START", 1)
        Try
            ' The insert runs on a thread-pool thread, so QSOInserted handlers run there too.
            ' Windows Forms handlers must marshal to the UI thread before touching controls.
            Await Task.Run(Sub()
                               Using conn As New SQLiteConnection(connectionString)
                                   conn.Open()
                                   Using cmd As New SQLiteCommand("
                                       INSERT OR IGNORE INTO adif_log
                                       (CALL, QSO_DATE, TIME_ON, FREQ, FREQ_RX, BAND, BAND_RX, MODE, 
                                        RST_RCVD, RST_SENT, NAME, QTH, STATION_CALLSIGN, COMMENT, ANT_AZ, GUID, CREATED_UTC,SRC)
                                       VALUES
                                       (@CALL, @QSO_DATE, @TIME_ON, @FREQ, @FREQ_RX, @BAND, @BAND_RX, @MODE,
                                        @RST_RCVD, @RST_SENT, @NAME, @QTH, @STATION_CALLSIGN, @COMMENT, @ANT_AZ, @GUID, @CREATED_UTC, @SRC);", conn)
                                       ' logDataNew is late-bound. It must expose Callsign,
                                       ' DateStartAdif, TimeStartAdif, Band, BandRX, Mode, RSTRec,
                                       ' RSTSent, Name, QTH, Comment, AntAZ and GUID. TXFreqAdif
                                       ' and RXFreqAdif must be strings because Replace is called
                                       ' on them.
                                       cmd.Parameters.AddWithValue("@CALL", logDataNew.Callsign)
                                       cmd.Parameters.AddWithValue("@QSO_DATE", logDataNew.DateStartAdif)
                                       cmd.Parameters.AddWithValue("@TIME_ON", logDataNew.TimeStartAdif)
                                       cmd.Parameters.AddWithValue("@FREQ", logDataNew.TXFreqAdif.Replace(",", "."))
                                       cmd.Parameters.AddWithValue("@FREQ_RX", logDataNew.RXFreqAdif.Replace(",", "."))
                                       cmd.Parameters.AddWithValue("@BAND", logDataNew.Band)
                                       cmd.Parameters.AddWithValue("@BAND_RX", logDataNew.BandRX)
                                       cmd.Parameters.AddWithValue("@MODE", logDataNew.Mode)
                                       cmd.Parameters.AddWithValue("@RST_RCVD", logDataNew.RSTRec)
                                       cmd.Parameters.AddWithValue("@RST_SENT", logDataNew.RSTSent)
                                       cmd.Parameters.AddWithValue("@NAME", logDataNew.Name)
                                       cmd.Parameters.AddWithValue("@QTH", logDataNew.QTH)
                                       cmd.Parameters.AddWithValue("@STATION_CALLSIGN", Form1.myCallsign)
                                       cmd.Parameters.AddWithValue("@COMMENT", logDataNew.Comment)
                                       cmd.Parameters.AddWithValue("@ANT_AZ", logDataNew.AntAZ)
                                       cmd.Parameters.AddWithValue("@GUID", logDataNew.GUID)
                                       ' UTC when stored
                                       cmd.Parameters.AddWithValue("@CREATED_UTC", DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss"))
                                       ' Real-time entries are marked "RealTime"; imported entries
                                       ' carry their file path instead.
                                       cmd.Parameters.AddWithValue("@SRC", "RealTime")      ' Set the "source" archive/original
                                       cmd.ExecuteNonQuery()
                                   End Using

                                   ' Read back the actual rowid of the new record
                                   Dim newId As Long
                                   Using cmdId As New SQLiteCommand("SELECT last_insert_rowid();", conn)
                                       newId = Convert.ToInt64(cmdId.ExecuteScalar())
                                       Logger.WriteDebug($"SQLiteLogger: QSOInserted({logDataNew.Callsign}, {newId})", 4)
                                       ' This connection made no other insert. If INSERT OR IGNORE
                                       ' drops the row because its GUID already exists,
                                       ' last_insert_rowid() returns 0 and no event is raised.
                                       If newId > 0 Then
                                           Logger.WriteDebug($"SQLiteLogger.WriteQSOToSQLiteAsync: QSO inserted ({logDataNew.Callsign})", 1)
                                           ' --- Now we have the real, actual ID ---
                                           RaiseEvent QSOInserted(logDataNew.Callsign, newId)
                                           Logger.WriteDebug("SQLiteLogger.WriteQSOToSQLiteAsync: Event QSOInserted raised", 1)
                                       End If
                                   End Using ' cmdId

                               End Using ' conn
                           End Sub) ' Task.Run
            Logger.WriteDebug("SQLiteLogger.WriteQSOToSQLiteAsync: QSO inserted (" & logDataNew.Callsign & ")", 1)
        Catch ex As Exception
            Logger.WriteDebug("SQLiteLogger.WriteQSOToSQLiteAsync: " & ex.Message, 2)
        End Try
    End Function

    Public Async Function ImportSingleAdiFileAsync(filePath As String,
                                                   moveAfterImport As Boolean,
                                                   Optional logAction As Action(Of String, Color) = Nothing
                                                  ) As Task(Of (Imported As Integer, Skipped As Integer, Errors As Integer))

        Dim counterImported As Integer = 0
        Dim counterSkipped As Integer = 0
        Dim counterErrors As Integer = 0
        Dim counterTotal As Integer = 0

        Dim skippedMessages As New List(Of String)
        Dim errorMessages As New List(Of String)

        Try
            ' A missing or blank path returns (0, 0, 1), i.e. one error and nothing read.
            If String.IsNullOrWhiteSpace(filePath) OrElse Not File.Exists(filePath) Then
                Logger.WriteDebug($"ImportSingleAdiFileAsync: invalid file '{filePath}'", 2)
                Return (0, 0, 1)
            End If

            Dim content As String
            Using reader As New StreamReader(filePath, System.Text.Encoding.UTF8)
                content = Await reader.ReadToEndAsync()
            End Using
            If String.IsNullOrWhiteSpace(content) Then
                Logger.WriteDebug($"ImportSingleAdiFileAsync: {filePath} empty", 2)
                ' An empty or whitespace-only file counts as one skipped entry.
                Return (0, 1, 0)
            End If

            ' ADIF blocks get into the base, not the header
            Dim entries = content.Split(New String() {"<EOR>"}, StringSplitOptions.RemoveEmptyEntries)
            logAction?.Invoke($"Found {entries.Length} entries in {Path.GetFileName(filePath)}", Color.Cyan)
            Logger.WriteDebug($"ImportSingleAdiFileAsync: Found {entries.Length} entries", 0)

            Using conn As New SQLiteConnection(connectionString)
                conn.Open()

                ' speed up
                Using cmdPragma As New SQLiteCommand("PRAGMA synchronous=OFF; PRAGMA journal_mode=MEMORY;", conn)
                    cmdPragma.ExecuteNonQuery()
                End Using

                ' load all GUIDs in advance into HashSet
                Dim knownGuids As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                ' The test GUID<>'' excludes both NULL and empty GUIDs, so GetString never
                ' receives NULL.
                Using cmdLoadGuid As New SQLiteCommand("SELECT GUID FROM adif_log WHERE GUID<>'';", conn)
                    Using r = cmdLoadGuid.ExecuteReader()
                        While r.Read()
                            knownGuids.Add(r.GetString(0))
                        End While
                    End Using
                End Using
                Logger.WriteDebug($"ImportSingleAdiFileAsync: Known GUIDs preloaded: {knownGuids.Count}", 0)

                ' The whole file is written in one transaction. Failures of single records are
                ' caught inside the loop, so rows before and after a failed record are still
                ' committed. If anything outside the loop throws before Commit, disposing the
                ' transaction rolls back the whole file.
                Using tx = conn.BeginTransaction()
                    Using cmd = New SQLiteCommand("
                INSERT INTO adif_log
                (CALL, QSO_DATE, TIME_ON, FREQ, FREQ_RX, BAND, BAND_RX, MODE,
                 RST_RCVD, RST_SENT, NAME, QTH, STATION_CALLSIGN, COMMENT, ANT_AZ, GUID, CREATED_UTC, SRC)
                VALUES
                (@CALL, @QSO_DATE, @TIME_ON, @FREQ, @FREQ_RX, @BAND, @BAND_RX, @MODE,
                 @RST_RCVD, @RST_SENT, @NAME, @QTH, @STATION_CALLSIGN, @COMMENT, @ANT_AZ, @GUID, @CREATED_UTC, @SRC)", conn, tx)

                        ' Parameters once
                        For Each pName In {"@CALL", "@QSO_DATE", "@TIME_ON", "@FREQ", "@FREQ_RX", "@BAND", "@BAND_RX", "@MODE",
                                       "@RST_RCVD", "@RST_SENT", "@NAME", "@QTH", "@STATION_CALLSIGN", "@COMMENT", "@ANT_AZ", "@GUID", "@CREATED_UTC", "@SRC"}
                            cmd.Parameters.Add(New SQLiteParameter(pName))
                        Next
                        cmd.Prepare()


                        ' One prepared command is reused for every record. All 18 parameters are
                        ' assigned on each pass, so no value carries over from the previous
                        ' record.
                        For Each adifEntry In entries
                            counterTotal += 1
                            Try
                                Dim entry = adifEntry.Trim()
                                ' Text after the last "<EOR>" (usually just a line break) becomes
                                ' an entry here and is counted as skipped. It is included in
                                ' counterTotal.
                                If String.IsNullOrWhiteSpace(entry) OrElse entry.StartsWith("<PROGRAM", StringComparison.OrdinalIgnoreCase) Then
                                    counterSkipped += 1
                                    skippedMessages.Add($"Empty/non-QSO entry #{counterTotal}")
                                    Continue For
                                End If

                                Dim qso = New With {
                                .Callsign = GetAdifValue(entry, "CALL"),
                                .DateStartAdif = GetAdifValue(entry, "QSO_DATE"),
                                .TimeStartAdif = GetAdifValue(entry, "TIME_ON"),
                                .TXFreqAdif = GetAdifValue(entry, "FREQ"),
                                .RXFreqAdif = GetAdifValue(entry, "FREQ_RX"),
                                .Band = GetAdifValue(entry, "BAND"),
                                .BandRX = GetAdifValue(entry, "BAND_RX"),
                                .Mode = GetAdifValue(entry, "MODE"),
                                .RSTRec = GetAdifValue(entry, "RST_RCVD"),
                                .RSTSent = GetAdifValue(entry, "RST_SENT"),
                                .Name = GetAdifValue(entry, "NAME"),
                                .QTH = GetAdifValue(entry, "QTH"),
                                .Comment = GetAdifValue(entry, "COMMENT"),
                                .AntAZ = GetAdifValue(entry, "ANT_AZ"),
                                .GUID = GetAdifValue(entry, "GUID"),  ' first try GUID
                                .Station = GetAdifValue(entry, "STATION_CALLSIGN")
                            }

                                ' Checks
                                If String.IsNullOrEmpty(qso.Callsign) OrElse String.IsNullOrEmpty(qso.DateStartAdif) Then
                                    counterSkipped += 1
                                    skippedMessages.Add($"missing CALL/DATE in entry #{counterTotal}")
                                    Continue For
                                End If
                                ' A record without STATION_CALLSIGN is taken as the own station's.
                                ' The comparison ignores case. The stored value is always
                                ' Form1.myCallsign, never the file's value.
                                If Not String.IsNullOrEmpty(qso.Station) AndAlso
                               Not String.Equals(qso.Station, Form1.myCallsign, StringComparison.OrdinalIgnoreCase) Then
                                    counterSkipped += 1
                                    skippedMessages.Add($"foreign QSO {qso.Callsign}/{qso.Station}")
                                    Continue For
                                End If

                                ' GUID calculation (or from ADIF or self-generated)
                                Dim guidVal As String = If(String.IsNullOrEmpty(qso.GUID),
                                                       helper.GetMD5Hash($"{qso.Callsign}{qso.DateStartAdif}{qso.TimeStartAdif}{qso.TXFreqAdif}"),
                                                       qso.GUID)

                                ' Check directly with HashSet
                                If knownGuids.Contains(guidVal) Then
                                    counterSkipped += 1
                                    skippedMessages.Add($"duplicate {qso.Callsign} {qso.DateStartAdif} {qso.TimeStartAdif}")
                                    Continue For
                                End If
                                ' The key is added before the insert. A later record in this file
                                ' with the same key is therefore skipped as a duplicate, even if
                                ' this record's insert fails.
                                knownGuids.Add(guidVal)

                                ' Insert
                                cmd.Parameters("@CALL").Value = qso.Callsign
                                cmd.Parameters("@QSO_DATE").Value = qso.DateStartAdif
                                cmd.Parameters("@TIME_ON").Value = qso.TimeStartAdif
                                ' Commas become dots so that ParseDoubleSafe can read the value
                                ' back with the invariant culture.
                                cmd.Parameters("@FREQ").Value = qso.TXFreqAdif.Replace(",", ".")
                                cmd.Parameters("@FREQ_RX").Value = qso.RXFreqAdif.Replace(",", ".")
                                cmd.Parameters("@BAND").Value = qso.Band
                                cmd.Parameters("@BAND_RX").Value = qso.BandRX
                                cmd.Parameters("@MODE").Value = qso.Mode
                                cmd.Parameters("@RST_RCVD").Value = qso.RSTRec
                                cmd.Parameters("@RST_SENT").Value = qso.RSTSent
                                cmd.Parameters("@NAME").Value = qso.Name
                                cmd.Parameters("@QTH").Value = qso.QTH
                                cmd.Parameters("@STATION_CALLSIGN").Value = Form1.myCallsign
                                cmd.Parameters("@COMMENT").Value = qso.Comment
                                cmd.Parameters("@ANT_AZ").Value = qso.AntAZ
                                cmd.Parameters("@GUID").Value = guidVal
                                cmd.Parameters("@CREATED_UTC").Value = DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss")
                                ' SRC holds the full path of the imported file; real-time inserts
                                ' store "RealTime" instead.
                                cmd.Parameters("@SRC").Value = filePath

                                cmd.ExecuteNonQuery()
                                counterImported += 1

                                ' A progress line appears only when the 500th, 1000th, ... record
                                ' is itself imported. Skipped records leave the loop before
                                ' reaching this point.
                                If counterTotal Mod 500 = 0 Then
                                    logAction?.Invoke($"Import running... {counterTotal} QSOs", Color.LightGray)
                                End If

                            Catch ex As Exception
                                counterErrors += 1
                                errorMessages.Add($"#{counterTotal}: {ex.Message}")
                                Logger.WriteDebug($"ImportSingleAdiFileAsync: entry #{counterTotal} error {ex.Message}", 2)
                            End Try
                        Next

                        tx.Commit()
                    End Using
                End Using
            End Using

            ' If desired: move the file
            If moveAfterImport AndAlso counterImported > 0 Then
                Try
                    Dim archiveDir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Imported Adifs")
                    If Not Directory.Exists(archiveDir) Then Directory.CreateDirectory(archiveDir)
                    Dim dst = Path.Combine(archiveDir, Path.GetFileName(filePath))
                    If File.Exists(dst) Then File.Delete(dst)
                    File.Move(filePath, dst)
                Catch ex As Exception
                    counterErrors += 1
                    errorMessages.Add($"move error: {ex.Message}")
                End Try
            End If

            Logger.WriteDebug($"ImportSingleAdiFileAsync: done {counterImported} imported, {counterSkipped} skipped, {counterErrors} errors", 1)

            ' --- Logbook output: summary ---
            logAction?.Invoke($"--- Import finished: Imported={counterImported}, Skipped={counterSkipped}, Errors={counterErrors}, Total={counterTotal} ---", Color.LightBlue)

            ' --- Detailed listing ---
            If skippedMessages.Count > 0 Then
                logAction?.Invoke($"Skipped {skippedMessages.Count} QSOs:", Color.Orange)
                For Each s In skippedMessages.Take(30)   ' Max. 30 anzeigen, um das Logfenster nicht zu zuechern
                    logAction?.Invoke("  " & s, Color.DarkOrange)
                Next
                If skippedMessages.Count > 30 Then
                    logAction?.Invoke($"  ... ({skippedMessages.Count - 30} more not shown)", Color.Gray)
                End If
            End If

            If errorMessages.Count > 0 Then
                logAction?.Invoke($"Errors ({errorMessages.Count}):", Color.Red)
                For Each e In errorMessages.Take(10)     ' Max. 10 anzeigen
                    logAction?.Invoke("  " & e, Color.Red)
                Next
                If errorMessages.Count > 10 Then
                    logAction?.Invoke($"  ... ({errorMessages.Count - 10} more not shown)", Color.Gray)
                End If
            End If

        Catch ex As Exception
            counterErrors += 1
            Logger.WriteDebug($"ImportSingleAdiFileAsync: fatal {ex.Message}", 2)
            logAction?.Invoke($"Fatal error: {ex.Message}", Color.Red)
        End Try

        Return (counterImported, counterSkipped, counterErrors)
    End Function


End Class
