Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Čerstvá databáza testu: stand-in SQL Servera na voľnom porte s novým súborom; My.Settings programu ukazujú naň.
''' </summary>
Public NotInheritable Class Databaza
    Implements IDisposable

    Private ReadOnly server As Process
    Public ReadOnly Property ConnString As String

    ''' <summary>
    ''' Each instance gets its own server process, database file and files folder, so a test starts
    ''' from the seed scripts alone; the server is killed in Dispose.
    ''' </summary>
    Public Sub New(Optional sDoplnkom As Boolean = True)
        ' Binding to port 0 makes the OS pick a free loopback port; the listener is stopped at
        ' once so the server process can bind the same port.
        Dim listener = New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' Each script path is wrapped in quotes so paths with spaces stay one argument; with
        ' sDoplnkom False only Kusto.sql is passed.
        Dim skripty = """" & Path.Combine(Koren, "db", "Kusto.sql") & """" & If(sDoplnkom, " """ & Path.Combine(Koren, "db", "MaterialPredpis.sql") & """", "")
        Dim subor = Path.Combine(Path.GetTempPath(), "kusto-test-" & Guid.NewGuid().ToString("N") & ".db")
        ' The server runs under mono with arguments port, database file and scripts; stdout is
        ' redirected so the constructor can wait for its first line.
        server = Process.Start(New ProcessStartInfo("mono", $"""{Path.Combine(Koren, "stubs", "SqlServer", "bin", "Debug", "net48", "SqlServer.exe")}"" {port} ""{subor}"" {skripty}") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' ReadLine blocks until the server prints a line and returns Nothing if it exits first;
        ' only a line containing "listening" counts as ready.
        Dim riadok = server.StandardOutput.ReadLine()
        If riadok Is Nothing OrElse Not riadok.Contains("listening") Then Throw New InvalidOperationException("Stand-in SQL Servera neštartoval: " & riadok)
        ConnString = $"Data Source=127.0.0.1,{port};Initial Catalog=Kusto;User ID=kusto;Password=kusto;Encrypt=False"
        ' The program under test reads these settings, so its forms connect to this database and
        ' store files in a new folder for each instance.
        Global.Kusto.My.MySettings.Default("ConnString") = ConnString
        Global.Kusto.My.MySettings.Default("SuboryAdresar") = Path.Combine(Path.GetTempPath(), "kusto-subory-" & Guid.NewGuid().ToString("N"))
    End Sub

    ''' <summary>
    ''' Opens a new connection per call and returns the first column of the first row; tests also
    ''' pass UPDATE statements through it and ignore the result.
    ''' </summary>
    Public Function Hodnota(sql As String) As Object
        Using conn As New SqlConnection(ConnString)
            conn.Open()
            Return New SqlCommand(sql, conn).ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Prihlási používateľa tak, ako pri štarte programu: F_Main sa otvorí a jeho Load prihlási účet OS.
    ''' </summary>
    Public Function Prihlas() As Global.Kusto.F_Main
        ' F_Main's Load looks up the OS account, so the seeded root account is renamed to it
        ' first; DoEvents lets the queued Load and messages run before returning.
        Hodnota("UPDATE T_Uzivatelia SET Login = '" & Environment.UserName & "' WHERE Login = 'root'")
        Dim hlavne = New Global.Kusto.F_Main()
        hlavne.Show()
        Application.DoEvents()
        Return hlavne
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Pooled connections are released before the server dies; forms are copied to a list
        ' because disposing one removes it from OpenForms during the loop.
        SqlConnection.ClearAllPools()
        For Each okno In Application.OpenForms.Cast(Of Form).ToList()
            okno.Dispose()
        Next
        ' WaitForExit makes sure the process is gone before the next test, which the assembly
        ' attribute runs strictly one after another.
        server.Kill()
        server.WaitForExit()
    End Sub

    ''' <summary>
    ''' Walks up from the test binaries until a folder holds Kusto.sln; TrimEnd drops a trailing
    ''' separator so GetDirectoryName returns the parent rather than the same folder.
    ''' </summary>
    Public Shared ReadOnly Property Koren As String
        Get
            Dim adresar = AppDomain.CurrentDomain.BaseDirectory
            While Not File.Exists(Path.Combine(adresar, "Kusto.sln"))
                adresar = Path.GetDirectoryName(adresar.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Return adresar
        End Get
    End Property
End Class

''' <summary>
''' Odpovedá na modálne hlásenia (MessageBox) počas testu a zapisuje ich titulky a texty.
''' </summary>
Public NotInheritable Class Dialogy
    Implements IDisposable

    ''' <summary>
    ''' A WinForms timer ticks on the UI thread, so it still fires inside the modal loop of a
    ''' message box.
    ''' </summary>
    Private ReadOnly casovac As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Answers are used in the order given, one per message box; for example Dialogy(No, Yes)
    ''' answers No, then Yes, then OK to any further box.
    ''' </summary>
    Private ReadOnly odpovede As Queue(Of DialogResult)
    Public ReadOnly Hlasenia As New List(Of String)

    Public Sub New(ParamArray odpovede As DialogResult())
        Me.odpovede = New Queue(Of DialogResult)(odpovede)
        AddHandler casovac.Tick, AddressOf Odpovedz
        casovac.Start()
    End Sub

    Private Sub Odpovedz(sender As Object, e As EventArgs)
        For Each okno In Application.OpenForms.Cast(Of Form).ToList()
            ' Message boxes are found by type name, and their text is read from the private field
            ' msgbox_text; each is recorded as "title: text".
            If okno.GetType().Name = "MessageBoxForm" AndAlso okno.Visible Then
                Hlasenia.Add(okno.Text & ": " & CStr(okno.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(okno)))
                ' Setting DialogResult closes the modal box and makes MessageBox.Show return this
                ' value; with the queue empty the answer is OK.
                okno.DialogResult = If(odpovede.Count > 0, odpovede.Dequeue(), DialogResult.OK)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keď sa otvorí modálne okno typu T, vykoná s ním akciu (napr. výber a zatvorenie).
    ''' </summary>
    Public Sub Ked(Of T As Form)(akcia As Action(Of T))
        ' A one-shot timer per call polls every 50 ms for a visible form of type T; it is disposed
        ' before the action so it cannot fire again while the action runs.
        Dim cakanie As New Timer With {.Interval = 50}
        AddHandler cakanie.Tick, Sub()
                                     Dim okno = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                     If okno Is Nothing Then Return
                                     cakanie.Dispose()
                                     akcia(okno)
                                 End Sub
        cakanie.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        casovac.Dispose()
    End Sub
End Class

Public Module Ovladace
    ''' <summary>
    ''' Ovládací prvok okna podľa textu (tlačidlá okien postavených v kóde nemajú polia).
    ''' </summary>
    Public Function Najdi(Of T As Control)(rodic As Control, text As String) As T
        ' Depth-first: a control is checked, then its children, before the next sibling; the first
        ' exact text match wins and Nothing means no match.
        For Each prvok As Control In rodic.Controls
            If TypeOf prvok Is T AndAlso prvok.Text = text Then Return CType(prvok, T)
            Dim vnoreny = Najdi(Of T)(prvok, text)
            If vnoreny IsNot Nothing Then Return vnoreny
        Next
        Return Nothing
    End Function

    Public Function OtvoreneOkno(Of T As Form)() As T
        ' The form last added to OpenForms, i.e. the one a button just opened, or Nothing if none
        ' is open.
        Return Application.OpenForms.OfType(Of T).LastOrDefault()
    End Function
End Module
