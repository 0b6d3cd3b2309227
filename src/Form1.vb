Imports System.IO
Imports System.Net

Public Class Form1
    ''' <summary>
    ''' Each subfolder directly under this path is treated as one shop's data and read by
    ''' LoadShopData.
    ''' </summary>
    Private rootFolderPath As String = "C:\stockx\ter\"
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.CenterToScreen()
        ' The update check runs before the grid is filled. If the check or download fails, it
        ' shows a message and returns, so loading continues.
        CheckForUpdate()
        LoadShopData()
        Form2.Visible = True
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch. Rows are cleared, then each subfolder holding all three
    ''' files adds one row per line, in folder order.
    ''' </summary>
    Public Sub LoadShopData()
        DataGridView1.Rows.Clear()
        If Directory.Exists(rootFolderPath) Then
            Dim folders() As String = Directory.GetDirectories(rootFolderPath)
            Dim requiredFiles() As String = {"name.cx", "ar.cx", "kes.cx"}

            For Each folder As String In folders
                Dim hasAllFiles As Boolean = True

                ' A folder missing any of the three files is skipped entirely.
                For Each fileName As String In requiredFiles
                    If Not File.Exists(Path.Combine(folder, fileName)) Then
                        hasAllFiles = False
                        Exit For
                    End If
                Next

                If hasAllFiles Then
                    Dim nameFilePath As String = Path.Combine(folder, "name.cx")
                    Dim arFilePath As String = Path.Combine(folder, "ar.cx")
                    Dim kesFilePath As String = Path.Combine(folder, "kes.cx")

                    ' The three files are parallel lists: line i of each gives the name, price and
                    ' stock of the same product.
                    Dim productNames() As String = File.ReadAllLines(nameFilePath)
                    Dim prices() As String = File.ReadAllLines(arFilePath)
                    Dim stocks() As String = File.ReadAllLines(kesFilePath)

                    ' Folders whose files differ in line count add no rows. For example, 5 names
                    ' with 4 prices are skipped, because indexing would run past the shorter
                    ' array.
                    If productNames.Length = prices.Length AndAlso productNames.Length = stocks.Length Then
                        'Oszlopok létrehozása, ha még nem léteznek
                        If DataGridView1.Columns.Count = 0 Then
                            DataGridView1.Columns.Add("ProductName", "Termék neve")
                            DataGridView1.Columns.Add("Price", "Ár")
                            DataGridView1.Columns.Add("Stock", "Készlet")
                        End If


                        For i As Integer = 0 To productNames.Length - 1
                            DataGridView1.Rows.Add(productNames(i), prices(i), stocks(i))
                        Next
                    Else
                    End If
                End If
            Next
        Else
        End If

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Filters on each text change by hiding rows rather than removing them, so clearing the box
    ''' shows them again.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        Dim searchText As String = TextBox1.Text.ToLower()

        For Each row As DataGridViewRow In DataGridView1.Rows
            If row.IsNewRow Then Continue For

            Dim isMatch As Boolean = False

            For Each cell As DataGridViewCell In row.Cells
                ' A row stays visible if any cell contains the text. With an empty box, every row
                ' with a non-Nothing cell matches, since Contains of an empty string is true.
                If cell.Value IsNot Nothing AndAlso cell.Value.ToString().ToLower().Contains(searchText) Then
                    isMatch = True
                    Exit For
                End If
            Next

            row.Visible = isMatch
        Next
    End Sub
    ''' <summary>
    ''' Compares the downloaded version string with the built-in one. When newer, it starts an
    ''' existing installer or downloads one.
    ''' </summary>
    Private Sub CheckForUpdate()
        Dim versionUrl As String = "https://updates.example/stockx/version.txt"
        Dim currentVersion As String = "1.0.0.8"
        Dim latestVersion As String = ""


        Using webClient As New WebClient()
            Try
                latestVersion = webClient.DownloadString(versionUrl).Trim()
            Catch ex As Exception
                MessageBox.Show("Hiba történt a verzió ellenőrzése során. Ellenőrizd a kapcsolatot.")
                Return
            End Try
        End Using


        If CompareVersions(currentVersion, latestVersion) Then
            ' The file name embeds the version, so an installer already downloaded for that
            ' version is reused.
            Dim updateFilePath As String = "c:\stockx\stockx_" & latestVersion & ".exe"

            If File.Exists(updateFilePath) Then
                Process.Start(updateFilePath)
                Application.Exit()
            Else
                MessageBox.Show("Frissítés elérhető!")
                DownloadAndUpdate(latestVersion)
            End If
        Else
        End If
    End Sub

    Private Function CompareVersions(ByVal current As String, ByVal latest As String) As Boolean
        Dim currentVer As Version = Nothing
        Dim latestVer As Version = Nothing
        If Version.TryParse(current, currentVer) AndAlso Version.TryParse(latest, latestVer) Then
            Return currentVer < latestVer
        End If

        ' This is the fallback when either string is not a valid version: a culture-sensitive text
        ' comparison.
        Return String.Compare(current, latest) < 0
    End Function


    Private Sub DownloadAndUpdate(ByVal latestVersion As String)
        'CheckForUpdate extrás verzió ellenőrzés miatt
        Dim updateUrl As String = "https://updates.example/stockx/stockx.exe"


        Using webClient As New WebClient()
            ' This is the same versioned path CheckForUpdate looks for, so the next check finds
            ' this file.
            Dim updateFilePath As String = "c:\stockx\stockx_" & latestVersion & ".exe"
            Try
                webClient.DownloadFile(updateUrl, updateFilePath)
            Catch ex As Exception
                MessageBox.Show("Hiba történt a frissítés letöltése során. Ellenőrizd a kapcsolatot.")
                Return
            End Try


            ' This is reached only after a successful download, because the Catch returns first.
            Process.Start(updateFilePath)
            Application.Exit()
        End Using
    End Sub
End Class
