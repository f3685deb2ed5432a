' Handles four Form1 jobs: a timer that probes the TCI link and reconnects it, a two-stage load of
' the QSO log from SQLite into DataGridViewLog, an incremental refresh that appends rows newer
' than the grid's highest id, and a UDP loop that passes received text to the ADIF parser. The
' load methods and the refresh all replace DataGridViewLog.DataSource. The load methods also
' replace QsoList. Database reads run on pool threads. Grid changes are made on the UI thread. The
' refresh only merges when the grid is bound to a DataTable. Otherwise it calls the full load.
Imports System.Net.WebRequestMethods
Imports System.Text
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Web
Imports System.Data
Imports System.Data.SQLite
Imports System.ComponentModel


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ' FORM1 Timer Handler
    Private Async Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Logger.WriteDebug("Form1: Timer2.Tick() connect timer init", 0)
        ' timer2seconds counts ticks since the last check. Tick 1 gives 1 and skips the check.
        ' Tick 2 gives 2, runs the check and resets the count to 0.
        timer2seconds += 1
        ' Each check runs on every second tick, and the counter resets only after any reconnect
        ' has been awaited; ticks that arrive while its socket is still connecting skip the check,
        ' so no second reconnect starts.
        If timer2seconds >= 2 And TCI.getWSState() <> Net.WebSockets.WebSocketState.Connecting Then
            Logger.WriteDebug("Form1: Timer2.Tick() connect timer > 2 ticks", 0)
            ' Check the status of the connection
            Logger.WriteDebug("Form1: Timer2.Tick() connect timer send isalive?", 0)
            ' Send 'ISALIVE?' Text
            If TCI.sendTci("ISALIVE? (Twigger)") = False Then
                Logger.WriteDebug("Form1: Timer2.Tick() connect timer - got false - calling reConnectTCI()", 2)
                ' The handler stays suspended here until the reconnect finishes. The count is
                ' therefore not reset while the reconnect is still pending.
                Await TCI.reConnect(TCIIP, TCIPort)
            End If

            timer2seconds = 0
        End If
    End Sub

    ' SQLite-DB Util and View-functions (Form1)

#Region "SortableBindingList"

    ''' <summary>
    ''' Parameterless signature matching the LogFullyLoaded event, which is raised once the full
    ''' list is bound.
    ''' </summary>
    Public Delegate Sub LogFullyLoadedEventHandler()

    ''' <summary>
    ''' Loads in two stages so the grid fills quickly. The first stage loads maxRows rows when
    ''' maxRows is above zero, otherwise pageSize rows. For example, maxRows = 500 shows 500 rows
    ''' first. The second stage then rebinds the grid to the list loaded with argument 0.
    ''' </summary>
    Public Async Function ReadSQLiteAndDisplayInGrid(Optional maxRows As Integer = 0) As Task
        Try
            Logger.WriteDebug("Form1: ReadSQLiteAndDisplayInGrid() start", 0)

            ' First get total count quickly
            Dim totalCount As Integer = Await Task.Run(Function() dbLogger.GetTotalQsoCount())

            ' Load data into memory
            Dim firstPageList As List(Of QSOEntry) = Await Task.Run(Function() dbLogger.LoadAllQSOs_List(If(maxRows > 0, maxRows, pageSize)))

            ' Create a COPY of the list for the grid
            Dim listForGrid = New List(Of QSOEntry)(firstPageList)

            ' Bind to grid
            QsoList = New SortableBindingList(Of QSOEntry)(listForGrid)
            ' Suspending layout around the rebind avoids repeated relayout while the grid rebuilds
            ' its rows and columns.
            DataGridViewLog.SuspendLayout()
            DataGridViewLog.DataSource = QsoList
            DataGridViewLog.ResumeLayout()

            ' Shows the first-stage count against the database total, e.g. "500 of 12000 QSOs".
            lblLoadedAdifFile.Text = $"SQLite-DB loaded ({QsoList.Count} of {totalCount} QSOs)"

            Logger.WriteDebug($"Form1: ReadSQLiteAndDisplayInGrid() done ({QsoList.Count} of {totalCount})", 0)

            ' === Background thread: only loads, the grid is rebound on the UI thread ===
            Await Task.Run(Sub()
                               ' Runs on a pool thread. The grid and label may only be changed on
                               ' the UI thread, which is why the rest goes through Me.Invoke.
                               Dim fullQsoList As List(Of QSOEntry) = dbLogger.LoadAllQSOs_List(0)
                               ' Invoke blocks the pool thread until the UI delegate returns.
                               ' Errors inside it are caught and logged there, so they do not
                               ' reach the outer Catch.
                               Me.Invoke(New MethodInvoker(Sub()
                                                               Try
                                                                   lblLoadedAdifFile.Text = $"SQLite-DB loaded ({fullQsoList.Count} QSOs, full view)"
                                                                   DataGridViewLog.SuspendLayout()
                                                                   QsoList = New SortableBindingList(Of QSOEntry)(fullQsoList)
                                                                   DataGridViewLog.DataSource = QsoList
                                                                   DataGridViewLog.ResumeLayout()
                                                                   Logger.WriteDebug("Form1: Grid rebound to full QSO list", 0)
                                                                   ' Handlers run on the UI thread after QsoList
                                                                   ' already holds the full list.
                                                                   RaiseEvent LogFullyLoaded()
                                                               Catch ex As Exception
                                                                   Logger.WriteDebug($"Form1: Background rebind error: {ex.Message}", 2)
                                                               End Try
                                                           End Sub))
                           End Sub)

        Catch ex As Exception
            ' Catches errors from the count query, the first-page load and the background load
            ' itself.
            Logger.WriteDebug($"Form1: ReadSQLiteAndDisplayInGrid() error: {ex.Message}", 2)
        End Try
    End Function

#End Region

#Region "Incremental refresh"

    ''' <summary>
    ''' Async Sub cannot be awaited by callers, so every error is caught and logged inside the
    ''' method.
    ''' </summary>
    Public Async Sub RefreshLogIncremental()
        Try
            Dim swTotal As Stopwatch = Stopwatch.StartNew()
            ' TryCast yields Nothing when the grid is bound to anything other than a DataTable,
            ' such as the SortableBindingList set by the full load. In that case the method takes
            ' the full-reload path.
            Dim currentDataSource As DataTable = TryCast(DataGridViewLog.DataSource, DataTable)
            Dim dt As DataTable = currentDataSource

            ' If grid not yet initialized, fall back to full load
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Logger.WriteDebug("Form1.RefreshLogIncremental(): Grid empty -> full reload", 3)
                Await ReadSQLiteAndDisplayInGrid()
                Return
            End If

            ' Save sorting state
            Dim sortColumn As DataGridViewColumn = DataGridViewLog.SortedColumn
            ' A grid SortOrder of None maps to Ascending. That value is only used when a sorted
            ' column exists.
            Dim sortOrder As ListSortDirection = If(DataGridViewLog.SortOrder = SortOrder.Descending,
                                                ListSortDirection.Descending,
                                                ListSortDirection.Ascending)

            ' Find highest ID currently in grid
            Dim lastId As Long = 0
            If dt.Columns.Contains("id") AndAlso dt.Rows.Count > 0 Then
                ' Example: with ids 1 to 120 in the table, lastId becomes 120, and only rows newer
                ' than 120 are requested. If every id is null, Compute returns DBNull and lastId
                ' stays 0.
                Dim maxIdObj As Object = dt.Compute("MAX(id)", "")
                If Not IsDBNull(maxIdObj) Then
                    lastId = Convert.ToInt64(maxIdObj)
                End If
            End If

            ' Load newer rows
            Dim swDb As Stopwatch = Stopwatch.StartNew()
            Dim newRows As DataTable = Await Task.Run(Function() dbLogger.LoadNewQSOs(lastId))
            swDb.Stop()
            Logger.WriteDebug($"RefreshLogIncremental(): LoadNewQSOs took {swDb.ElapsedMilliseconds} ms", 1)

            If newRows.Rows.Count > 0 Then
                Logger.WriteDebug($"RefreshLogIncremental(): Found {newRows.Rows.Count} new QSOs", 1)

                ' === PERF: ImportRow merge ===
                Dim swMerge As Stopwatch = Stopwatch.StartNew()
                DataGridViewLog.SuspendLayout()
                ' Detaching first means the grid receives no change notifications while ImportRow
                ' adds rows to the table on a pool thread.
                DataGridViewLog.DataSource = Nothing ' Detach from grid
                Await Task.Run(Sub()
                                   For Each row As DataRow In newRows.Rows
                                       dt.ImportRow(row)
                                   Next
                               End Sub)
                swMerge.Stop()
                Logger.WriteDebug($"RefreshLogIncremental(): ImportRow merge took {swMerge.ElapsedMilliseconds} ms", 1)

                ' === PERF: Rebind + Sort ===
                Dim swBind As Stopwatch = Stopwatch.StartNew()
                ' Rebinding shows the merged table. The saved column and direction are then
                ' applied again.
                DataGridViewLog.DataSource = dt
                DataGridViewLog.ResumeLayout()
                If sortColumn IsNot Nothing Then
                    DataGridViewLog.Sort(sortColumn, sortOrder)
                End If
                swBind.Stop()
                Logger.WriteDebug($"RefreshLogIncremental(): Rebind+Sort took {swBind.ElapsedMilliseconds} ms", 1)
            Else
                Logger.WriteDebug("RefreshLogIncremental(): No new QSOs found", 0)
            End If

            ' TOTAL timing:
            swTotal.Stop()
            Logger.WriteDebug($"RefreshLogIncremental(): TOTAL {swTotal.ElapsedMilliseconds} ms", 1)
        Catch ex As Exception
            Logger.WriteDebug($"RefreshLogIncremental() error: {ex.Message}", 2)
        End Try
    End Sub

#End Region

#Region "UDP Handler"

    ' Main1 UDP Listener
    Private Async Function udpListener() As Task
        ' The client is captured once, so the loop and the exception filter both refer to the same
        ' instance.
        Dim client = RUDPClient

        Try
            ' A receive or parse error is logged and the loop goes on; it ends when its client has
            ' been closed.
            While True
                Try
                    Dim receivedResults = Await client.ReceiveAsync()
                    ' ASCII decoding turns each byte above 127 into '?'.
                    Dim receivedString As String = System.Text.Encoding.ASCII.GetString(receivedResults.Buffer)
                    Logger.WriteDebug("Main1: udplistener received data", 0)
                    udplisten.ParseReceivedUDPAdif(receivedString)
                Catch ex As Exception When client.Client IsNot Nothing
                    Logger.WriteDebug("Main1: udplistener error: " & ex.Message, 2)
                End Try
            End While
        Catch
        End Try
    End Function

#End Region

End Class
