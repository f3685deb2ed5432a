Imports System.Collections.Concurrent
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("Twigger.Tests.StartFirst", "Twigger.Tests")>

''' <summary>The start test shows Form1 first, as the program starts; the others then share it.</summary>
Public Class StartFirst
    Implements Xunit.ITestCollectionOrderer
    Public Function OrderTestCollections(collections As IEnumerable(Of Xunit.Abstractions.ITestCollection)) As IEnumerable(Of Xunit.Abstractions.ITestCollection) Implements Xunit.ITestCollectionOrderer.OrderTestCollections
        Return collections.OrderBy(Function(c) Not c.DisplayName.EndsWith(".StartTests"))
    End Function
End Class

''' <summary>
''' Runs the program's forms on one UI thread, as the program does, and gives the tests its folder
''' (the INI, the SQLite log and the stand-ins' programs lie beside the test assembly).
''' Message boxes and other modal windows that open during a call are closed (an input box gets the
''' next of Answers) and their texts kept.
''' </summary>
Public Module TestHost
    Public ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly IniFile As String = Path.Combine(Dir, "Twigger.ini")
    Public ReadOnly DbFile As String = Path.Combine(Dir, "twigger-log.sqlite")
    Public ReadOnly Dialogs As New ConcurrentQueue(Of String)
    Public ReadOnly Answers As New ConcurrentQueue(Of String) ' typed into the input boxes that open
    Private ReadOnly work As New BlockingCollection(Of Action)
    Private ReadOnly uiThread As Thread = StartUiThread()

    ''' <summary>The program's default form instances; they belong to the UI thread, so use them in OnUi.</summary>
    Friend ReadOnly Property Forms As Twigger.My.MyProject.MyForms
        Get
            Return Twigger.My.MyProject.Forms
        End Get
    End Property

    Private Function StartUiThread() As Thread
        Dim t As New Thread(Sub()
                                Dim closer As New System.Windows.Forms.Timer With {.Interval = 200}
                                AddHandler closer.Tick, Sub() CloseModalWindows()
                                closer.Start()
                                Do
                                    Dim item As Action = Nothing
                                    If work.TryTake(item, 10) Then item()
                                    Application.DoEvents()
                                Loop
                            End Sub) With {.IsBackground = True}
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    Private Sub CloseModalWindows()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.Modal AndAlso Not TypeOf f Is QSOEdit AndAlso Not TypeOf f Is export Then
                ' Mono's message box draws its text itself and keeps it in a private field.
                Dim message = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                Dim box = f.Controls.OfType(Of TextBox)().FirstOrDefault()
                Dim answer As String = Nothing
                Dialogs.Enqueue(f.Text & ": " & If(message IsNot Nothing, CStr(message.GetValue(f)), String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text))))
                If box IsNot Nothing AndAlso Answers.TryDequeue(answer) Then
                    box.Text = answer
                    f.DialogResult = DialogResult.OK
                Else
                    f.DialogResult = If(f.AcceptButton IsNot Nothing, DialogResult.Yes, DialogResult.Cancel)
                End If
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>Runs f on the UI thread and returns its result; its exception comes back here.</summary>
    Public Function OnUi(Of T)(f As Func(Of T)) As T
        Dim done As New TaskCompletionSource(Of T)
        work.Add(Sub()
                     Try
                         done.SetResult(f())
                     Catch ex As Exception
                         done.SetException(ex)
                     End Try
                 End Sub)
        Return done.Task.GetAwaiter().GetResult()
    End Function

    Public Sub OnUi(a As Action)
        OnUi(Function()
                 a()
                 Return True
             End Function)
    End Sub

    ''' <summary>Waits, while the UI thread goes on, until cond holds on the UI thread.</summary>
    Public Function WaitFor(cond As Func(Of Boolean), Optional seconds As Integer = 15) As Boolean
        Dim until = DateTime.Now.AddSeconds(seconds)
        Do
            If OnUi(cond) Then Return True
            Thread.Sleep(50)
        Loop While DateTime.Now < until
        Return False
    End Function

    ''' <summary>Writes the INI the program reads, from "Section|Key=Value" lines.</summary>
    Public Sub WriteIni(ParamArray entries As String())
        Dim lines As New List(Of String)
        For Each group In entries.GroupBy(Function(e) e.Split("|"c)(0))
            lines.Add("[" & group.Key & "]")
            lines.AddRange(group.Select(Function(e) e.Split("|"c)(1)))
        Next
        File.WriteAllLines(IniFile, lines)
    End Sub

    ''' <summary>Starts a stand-in that lies beside the tests (stubs/) under Mono.</summary>
    Public Function StartStandIn(exe As String, args As String) As Process
        Dim p = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Dir, exe) & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        p.StandardOutput.ReadLine() ' each stand-in says first that it listens
        Return p
    End Function
End Module
