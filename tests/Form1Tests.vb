<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test runs in a new working directory of its own, where Mono reads C:\stockx\ter\ as one folder
' name, with the update server stand-in answering the program's fixed address through the proxy.
Public Class Form1Tests
    ''' <summary>
    ''' Each test gets a fresh random temp folder, because xUnit builds a new instance per test; the
    ''' constructor makes the folder's parent the working directory, so relative paths and
    ''' GetFiles(".") only see what this test wrote.
    ''' </summary>
    Private ReadOnly served As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "updates")
    ''' <summary>
    ''' Collects the text of each message box that CloseMessages closes, in the order they appeared,
    ''' across every ShowForm1 call in the same test.
    ''' </summary>
    Private ReadOnly messages As New List(Of String)

    ''' <summary>
    ''' Shared because the ThreadException handler is attached once, in the shared constructor;
    ''' ShowForm1 clears it before each form.
    ''' </summary>
    Private Shared ReadOnly errors As New List(Of Exception)

    ' Mono's Windows Forms hands an error in Form1's Load to this handler; with none, it would stop the
    ' message loops of other threads too.
    Shared Sub New()
        AddHandler Application.ThreadException, Sub(sender, e) errors.Add(e.Exception)
        ' Trusts the stand-in's certificate, as README's cert-sync does for a user.
        Dim standIn As New Security.Cryptography.X509Certificates.X509Certificate2(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "updates.pfx"))
        ' A certificate passes only when its SHA-1 hash string equals the pfx thumbprint, so the
        ' program's HTTPS requests are accepted only from the local server.
        ServicePointManager.ServerCertificateValidationCallback = Function(sender, certificate, chain, sslErrors) certificate.GetCertHashString() = standIn.Thumbprint
    End Sub

    Public Sub New()
        Directory.CreateDirectory(served)
        Directory.SetCurrentDirectory(Path.GetDirectoryName(served))
        File.WriteAllText(Path.Combine(served, "version.txt"), "1.0.0.8")
        Dim server As New Stubs.UpdateServer(served, 0)
        server.Start()
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & server.Port)
    End Sub

    Private Shared Sub MakeShop(name As String, names As String, prices As String, stocks As String)
        ' With stocks passed as Nothing, kes.cx is left out; the first test uses that to show such
        ' a shop adds no rows.
        Dim folder As String = Path.Combine("C:\stockx\ter\", name)
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "name.cx"), names)
        File.WriteAllText(Path.Combine(folder, "ar.cx"), prices)
        If stocks IsNot Nothing Then File.WriteAllText(Path.Combine(folder, "kes.cx"), stocks)
    End Sub

    ' Closes each of Mono's message boxes as it shows, and keeps its text.
    Private Function CloseMessages() As Timer
        ' A Windows Forms timer ticks on the UI thread, so its ticks still run inside the modal
        ' loop of an open message box.
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick,
            Sub()
                ' The list is copied first because closing a form removes it from OpenForms during
                ' the loop.
                For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If open.GetType().Name = "MessageBoxForm" Then
                        messages.Add(CStr(open.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(open)))
                        open.Close()
                    End If
                Next
            End Sub
        closer.Start()
        Return closer
    End Function

    Private Function ShowForm1() As Form1
        Dim form As New Form1()
        errors.Clear()
        ' Show raises Load before it returns, so the timer lives exactly as long as the message
        ' boxes from Load can appear.
        Using CloseMessages()
            form.Show()
        End Using
        ' Under Mono, Process.Start finds no /stockx/stockx_<version>.exe to start; no other error may show.
        Assert.All(errors, Sub(e) Assert.IsType(Of ComponentModel.Win32Exception)(e))
        Return form
    End Function

    Private Shared Function Rows(form As Form1, Optional visibleOnly As Boolean = False) As List(Of String)
        ' Each row becomes its cells joined by "|", for example "Alma|100|5". The blank new row is
        ' skipped, and visibleOnly also drops hidden rows.
        Return form.DataGridView1.Rows.Cast(Of DataGridViewRow).
            Where(Function(row) Not row.IsNewRow AndAlso (row.Visible OrElse Not visibleOnly)).
            Select(Function(row) String.Join("|", row.Cells.Cast(Of DataGridViewCell).Select(Function(cell) cell.Value))).ToList()
    End Function

    <Fact>
    Public Sub StockListAddsARowAProductOfEachCompleteShop()
        MakeShop("bolt1", "Alma" & vbLf & "Körte", "100" & vbLf & "200", "5" & vbLf & "7")
        MakeShop("nokes", "Szilva", "300", Nothing)
        ' "nokes" has no stock file, and "uneven" has two names but one price, so only bolt1's two
        ' products are expected.
        MakeShop("uneven", "Dió" & vbLf & "Mák", "400", "1" & vbLf & "2")

        Using form As Form1 = ShowForm1()
            Assert.Equal({"Termék neve", "Ár", "Készlet"}, form.DataGridView1.Columns.Cast(Of DataGridViewColumn).Select(Function(column) column.HeaderText))
            Assert.Equal({"Alma|100|5", "Körte|200|7"}, Rows(form))
        End Using
    End Sub

    <Fact>
    Public Sub SearchShowsOnlyRowsWithACellContainingTheTextInAnyCase()
        MakeShop("bolt1", "Alma" & vbLf & "Körte" & vbLf & "Almás pite", "100" & vbLf & "200" & vbLf & "350", "5" & vbLf & "7" & vbLf & "2")

        Using form As Form1 = ShowForm1()
            ' "ALM" matches "Alma" and "Almás pite" regardless of case. "20" matches only the
            ' price 200, and empty text shows all three rows again.
            form.TextBox1.Text = "ALM"
            Assert.Equal({"Alma|100|5", "Almás pite|350|2"}, Rows(form, True))
            form.TextBox1.Text = "20"
            Assert.Equal({"Körte|200|7"}, Rows(form, True))
            form.TextBox1.Text = ""
            Assert.Equal(3, Rows(form, True).Count)
        End Using
    End Sub

    <Fact>
    Public Sub StartOpensForm1AsTheMainWindowWithForm2()
        MakeShop("bolt1", "Alma", "100", "5")
        Dim title As String = Nothing, grid As List(Of String) = Nothing, form2Shown As Boolean

        Using closer As New Timer With {.Interval = 500}
            AddHandler closer.Tick,
                Sub()
                    ' Stopped at once so the handler runs only once. Closing the main form then
                    ' ends Application.Run.
                    closer.Stop()
                    Dim main As Form1 = StockX.My.MyProject.Forms.Form1
                    title = main.Text
                    grid = Rows(main)
                    form2Shown = StockX.My.MyProject.Forms.Form2.Visible
                    main.Close()
                End Sub
            closer.Start()
            StockX.My.MyProject.Application.Run(New String() {})
        End Using

        Assert.Equal("StockX V1.0.0.8", title)
        Assert.Equal({"Alma|100|5"}, grid)
        Assert.True(form2Shown)
    End Sub

    <Fact>
    Public Sub UpdateCheckLeavesTheSameVersionAlone()
        ShowForm1().Dispose()
        Assert.Empty(messages)
        Assert.Empty(Directory.GetFiles("."))
    End Sub

    <Fact>
    Public Sub UpdateCheckDownloadsANewerVersionOnceAndStartsIt()
        File.WriteAllText(Path.Combine(served, "version.txt"), "1.0.0.10")
        File.WriteAllText(Path.Combine(served, "stockx.exe"), "first build")
        ShowForm1().Dispose()
        Assert.Equal({"Frissítés elérhető!"}, messages)
        Assert.Equal("first build", File.ReadAllText("c:\stockx\stockx_1.0.0.10.exe"))

        ' Once downloaded, that file is started as it is, with no message and no new download.
        File.WriteAllText(Path.Combine(served, "stockx.exe"), "second build")
        ' The file already exists, so "second build" must not replace it, and messages must keep
        ' its single entry.
        ShowForm1().Dispose()
        Assert.Single(messages)
        Assert.Equal("first build", File.ReadAllText("c:\stockx\stockx_1.0.0.10.exe"))
    End Sub

    <Fact>
    Public Sub UpdateCheckSaysSoWhenTheDownloadFailsAndGoesOn()
        MakeShop("bolt1", "Alma", "100", "5")
        ' No stockx.exe is served, so the download gets a 404. The form must still load its row
        ' and leave no file behind.
        File.WriteAllText(Path.Combine(served, "version.txt"), "1.0.0.10")

        Using form As Form1 = ShowForm1()
            Assert.Equal({"Frissítés elérhető!", "Hiba történt a frissítés letöltése során. Ellenőrizd a kapcsolatot."}, messages)
            Assert.Equal(1, Rows(form).Count)
        End Using
        Assert.Empty(Directory.GetFiles("."))
    End Sub

    <Fact>
    Public Sub UpdateCheckSaysSoWhenTheServerCantBeReachedAndGoesOn()
        MakeShop("bolt1", "Alma", "100", "5")
        ' Binding to port 0 and stopping again yields a free port with nothing listening, so the
        ' proxy connection is refused.
        Dim nobody As New Sockets.TcpListener(IPAddress.Loopback, 0)
        nobody.Start()
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & CType(nobody.LocalEndpoint, IPEndPoint).Port)
        nobody.Stop()

        Using form As Form1 = ShowForm1()
            Assert.Equal({"Hiba történt a verzió ellenőrzése során. Ellenőrizd a kapcsolatot."}, messages)
            Assert.Equal(1, Rows(form).Count)
        End Using
    End Sub
End Class
