Imports System.Net
Imports System.Xml

''' <summary>
''' The constants hold the Dutch captions and status messages. Each status message is put in front
''' of Txt_Status, so the newest line shows at the top of the log.
''' </summary>
Public Class Form1
    Private Const locationText As String = "Installeer locatie ID servicetool"
    Private Const startInstallButtonText As String = "Start installeren"
    Private Const selectInstallButtonText As String = "Selecteer installeer locatie"
    Private Const searchForNewVersionText As String = "Zoek naar nieuwe versie"
    Private Const currentVersionText As String = "Huidige versie"
    Private Const newVersionText As String = "Nieuw versie"
    Private Const newFilesAvailableText As String = "Nieuwe bestand beschikbaar"
    Private Const fileToUpdateText As String = "bestanden om te updaten"
    Private Const processingFileText As String = "Update bestand number"
    Private Const noInternetConnectionText As String = "Geen internet verbinding"
    Private Const updatedText As String = "bijgewerkt"
    Private Const createFolderText As String = "map aanmaken"
    Private Const somethingWentWrongText As String = "Er is iets fout gegaan tijdens het updaten "
    Private Const alreadyLastVersionText As String = "Al de laatste versie geinstalleerd"
    Private Const problemsWhileDownloadingText As String = "Er waren problemen tijdens het downloaden"
    Private Const problemsAtStartUpText As String = "Problemen tijdens het opstarten"
    Private Const cannotFetchFileText As String = "kan het bestand niet ophalen!"
    Private Const selectInstallLocationTitle As String = "Selecteer locatie voor de servicetool"
    Private ReadOnly _webClient As New WebClient
    Private _finished As Klaar
    Private _ophaalLocatie As String
    ''' <summary>
    ''' This is the base address for the manifest and the downloads. It comes from the WEBORG
    ''' environment variable and falls back to a fixed address when that is not set. It must end
    ''' with a slash, because "release/…" is appended to it directly.
    ''' </summary>
    Private ReadOnly WebOrg As String = If(Environment.GetEnvironmentVariable("WEBORG"), "https://updates.example/")
    Private _internetVersie As String = ""
    ''' <summary>
    ''' Tracks the state of the single download in progress. GetFileFromWeb sets Bezig before it
    ''' waits, and DownloadFileCompleted moves it to Oke on success or to Fout on an error.
    ''' </summary>
    Public Enum Klaar
        Bezig
        Fout
        Oke
    End Enum
    ''' <summary>
    ''' Holds one file entry from the remote manifest, filled from the child elements of one "Files"
    ''' node.
    ''' </summary>
    Public Structure FileInfo
        Public Naam As String
        Public Lokatie As String
        Public DateTijd As DateTime
        Public Informatie As String
    End Structure
    ''' <summary>
    ''' BepaalAanpassen fills this list with the files that need downloading. ParUpdater then walks
    ''' it in order, using each zero-based index as the progress value.
    ''' </summary>
    Private ReadOnly _allFiles As New List(Of FileInfo)
    Private _instalLocation As String

    ''' <summary>
    ''' Runs the whole update: it checks the connection, loads the remote manifest, picks the
    ''' outdated or missing files and downloads each one with a backup and restore. Afterwards it
    ''' launches the service tool whatever the outcome.
    ''' </summary>
    Private Sub ParUpdater()

        If HasConnectivity() Then
            Dim staticMapLocatie As String = _instalLocation
            Dim locatie As String
            Dim configDoc As New XmlDataDocument
            ' With no resolver, loading the remote XML does not fetch external DTDs or entities.
            configDoc.XmlResolver = Nothing
            Dim nodes As XmlNodeList
            Try
                Me.SetTopLevel(True)
                Txt_Status.Text = searchForNewVersionText & vbNewLine & Txt_Status.Text
                Me.Refresh()
                ' The connectivity check requests this same manifest address, so reaching this
                ' point means the server answered at least once.
                Dim myWebAddress As String = WebOrg & "release/Info.xml"
                Using myWebClient As New WebClient, myWebReader As New IO.StreamReader(myWebClient.OpenRead(myWebAddress))
                    configDoc.Load(myWebReader)
                    nodes = configDoc.GetElementsByTagName("VolgNummer")
                    ' The remote version is the text of the first child of the first VolgNummer
                    ' element. If that element is missing, an exception goes to the outer Catch,
                    ' which reports a startup problem without detail.
                    _internetVersie = nodes.Item(0).ChildNodes.Item(0).InnerText.Trim
                End Using
                Try

                    ' The local version is only displayed here. Whether a file is downloaded
                    ' depends on the file dates compared in BepaalAanpassen.
                    Txt_Status.Text = currentVersionText & Space(1) & HuidigeParVersie() & vbNewLine & Txt_Status.Text
                    Txt_Status.Text = newVersionText & Space(1) & _internetVersie & vbNewLine & vbNewLine & Txt_Status.Text
                    Me.Refresh()
                    ' Each "Files" element describes one file. BepaalAanpassen reads them by child
                    ' position.
                    nodes = configDoc.GetElementsByTagName("Files")

                    BepaalAanpassen(staticMapLocatie, nodes)

                    'Verbinding grag neme met de web Org.
                    'Controle welke bestanden moeten aangepast worden
                    'Maak de noodzaklijke folders
                    'Maak de aanpassinge
                    If _allFiles.Count > 0 Then
                        Txt_Status.Text = newFilesAvailableText & vbNewLine & Txt_Status.Text
                        Pgb_Progresss.Visible = True
                        lbl_Status.Text = _allFiles.Count.ToString() & Space(1) & fileToUpdateText
                        ' The maximum is Count - 1 because the loop assigns the zero-based index.
                        ' For example, 3 files give values 0, 1 and 2, so the bar ends full.
                        Pgb_Progresss.Maximum = _allFiles.Count - 1
                        Me.Refresh()
                        For bestandNummer As Integer = 0 To _allFiles.Count - 1
                            With _allFiles(bestandNummer)
                                locatie = .Lokatie
                                Dim webMap As String
                                Pgb_Progresss.Value = bestandNummer
                                lbl_Info.Text = processingFileText & Space(1) & bestandNummer.ToString()
                                Me.Refresh()
                                ' Entries with an empty name are skipped, although they still
                                ' count in the progress total.
                                If .Naam <> "" Then
                                    ' A location of "\" means the install root. For Lokatie "bin"
                                    ' and Naam "a.dll", the download is release/bin/a.dll into
                                    ' install\bin\a.dll. For "\", it is release/a.dll into
                                    ' install\a.dll.
                                    If locatie = "\" Then
                                        webMap = ""
                                        locatie = ""
                                    Else
                                        webMap = locatie & "/"
                                        locatie &= "\"

                                    End If
                                    ' Before the download overwrites anything, the current file is
                                    ' moved to an OLD_ copy and its folder is created if needed.
                                    RenameIfPossible(String.Format("{0}\", staticMapLocatie), locatie, .Naam)
                                    Label2.Text = .Naam
                                    ' This call blocks until the completion handler reports the
                                    ' result, while still pumping window messages.
                                    If GetFileFromWeb(String.Format("{0}{1}{2}", _ophaalLocatie, webMap, .Naam), String.Format("{0}\{1}{2}", staticMapLocatie, locatie, .Naam)) Then
                                        Txt_Status.Text = String.Format("  {0}\{1}{2}{3}{4}", updatedText, locatie, .Naam, vbNewLine, Txt_Status.Text)
                                    Else
                                        Txt_Status.Text = String.Format("\{0}{1}  {2}{3}{4}", locatie, .Naam, cannotFetchFileText, vbNewLine, Txt_Status.Text)
                                        Me.Refresh()
                                        ' When the download fails, the OLD_ backup is put back.
                                        ' The partial or replaced file is deleted first so the
                                        ' rename does not collide.
                                        If IO.File.Exists(String.Format("{0}\{1}OLD_{2}", staticMapLocatie, locatie, .Naam)) Then
                                            If IO.File.Exists(String.Format("{0}\{1}{2}", staticMapLocatie, locatie, .Naam)) Then
                                                IO.File.Delete(String.Format("{0}\{1}{2}", staticMapLocatie, locatie, .Naam))
                                            End If
                                            Rename(String.Format("{0}\{1}OLD_{2}", staticMapLocatie, locatie, .Naam), String.Format("{0}\{1}{2}", staticMapLocatie, locatie, .Naam))
                                        End If
                                        Txt_Status.Text = String.Format(" {0}{1}{2}", somethingWentWrongText, vbNewLine, Txt_Status.Text)
                                        Me.Refresh()
                                    End If
                                End If
                            End With
                        Next
                        ' Runs once after all files are processed, resetting the bar and
                        ' cancelling anything left on the shared WebClient.
                        EndDownload()
                    Else
                        Txt_Status.Text = alreadyLastVersionText & Space(1) & vbNewLine & Txt_Status.Text
                    End If
                Catch ex As Exception
                    Txt_Status.Text = problemsWhileDownloadingText & Space(1) & ex.ToString & vbNewLine & Txt_Status.Text
                End Try
            Catch ex As Exception
                Txt_Status.Text = problemsAtStartUpText & Space(1) & vbNewLine & Txt_Status.Text
                Me.Refresh()
            End Try
        Else
            Txt_Status.Text = noInternetConnectionText & vbNewLine & Txt_Status.Text
        End If
        ' Reached on every path, including no connection and caught errors, so the tool always
        ' starts after an update attempt.
        StartServiceTool()
    End Sub

    ''' <summary>
    ''' Launches ID_Servicetool.exe from the install folder. After a successful start, End
    ''' terminates this application. If the start fails, the error is logged and the form stays
    ''' open.
    ''' </summary>
    Private Sub StartServiceTool()
        Dim startInfoPgr As New ProcessStartInfo
        startInfoPgr.FileName = _instalLocation & "\ID_Servicetool.exe"
        If ckbCreatedShortcutServicetool.Checked Then
            ' The argument string repeats the executable name before the /sct switch. The switch
            ' is passed only when the shortcut checkbox is ticked.
            startInfoPgr.Arguments = "ID_Servicetool.exe /sct"
        End If
        startInfoPgr.WorkingDirectory = _instalLocation
        startInfoPgr.UseShellExecute = True
        Try
            Process.Start(startInfoPgr)
        Catch ex As Exception
            Txt_Status.Text = problemsAtStartUpText & Space(1) & ex.Message & vbNewLine & Txt_Status.Text
            Return
        End Try

        End
    End Sub

    ''' <summary>
    ''' Returns the first line of the local Info.xml as the installed version, or "0" when that file
    ''' does not exist.
    ''' </summary>
    Private Function HuidigeParVersie() As String
        Dim lokaleVersie As String
        If IO.File.Exists(String.Format("{0}\Info.xml", _instalLocation)) Then
            Using reader As New IO.StreamReader(String.Format("{0}\Info.xml", _instalLocation))
                lokaleVersie = reader.ReadToEnd.Split({vbNewLine}, StringSplitOptions.None)(0)
            End Using
        Else
            lokaleVersie = "0"
        End If
        Return lokaleVersie
    End Function

    ''' <summary>
    ''' Starts an asynchronous download and then spins on Application.DoEvents until
    ''' DownloadFileCompleted changes _finished. This keeps progress events and repaints flowing. It
    ''' returns True only for the Oke state.
    ''' </summary>
    Private Function GetFileFromWeb(ByVal webLocationName As String, ByVal destinationName As String) As Boolean
        DownloadFile(webLocationName, destinationName)
        _finished = Klaar.Bezig
        Do While _finished = Klaar.Bezig
            Application.DoEvents()
        Loop
        If _finished = Klaar.Oke Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Counts the server as reachable only when a GET for the manifest gets a response. GetResponse
    ''' throws on error status codes, so those also return False.
    ''' </summary>
    Private Function HasConnectivity() As Boolean
        Try
            Dim myRequest As WebRequest = WebRequest.Create(New Uri(String.Format("{0}release/Info.xml", WebOrg)))
            Dim myResponse As WebResponse = Nothing
            Try
                myResponse = myRequest.GetResponse()
                myResponse.Close()
                Return True
            Catch ex As Exception
                myResponse.Close()
                Return False
            End Try
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The WebClient handlers are attached once here and shared by every download. The install
    ''' location defaults to the current directory until the user picks another folder.
    ''' </summary>
    Private Sub StartUpForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        AddHandler _webClient.DownloadProgressChanged, AddressOf ProgressChanged
        AddHandler _webClient.DownloadFileCompleted, AddressOf DownloadFileCompleted
        Me.Show()
        Me.Refresh()
        NameFormLabel()
        _ophaalLocatie = String.Format("{0}release/", WebOrg)
        _instalLocation = IO.Directory.GetCurrentDirectory
        lblInstalLocation.Text = "'" + _instalLocation + "'"
    End Sub

    Private Sub NameFormLabel()
        lblInstalLocationText.Text = locationText
        btnStartInstal.Text = startInstallButtonText
        btnSelectLocationServicetool.Text = selectInstallButtonText
    End Sub

    ''' <summary>
    ''' Reads child nodes 1 to 4 of each entry as name, folder, date and info. Child 0 is not used.
    ''' The date must match d/M/yyyy HH:mm:ss in the invariant culture, and a mismatch throws, which
    ''' aborts the whole list in ParUpdater. Entries whose info is "delete" (in any case) are
    ''' ignored.
    ''' </summary>
    Private Sub BepaalAanpassen(ByVal locatie As String, ByVal xmlnode As XmlNodeList)
        For i As Integer = 0 To xmlnode.Count - 1
            Dim model As FileInfo
            model.Naam = xmlnode(i).ChildNodes(1).InnerText.Trim
            model.Lokatie = xmlnode(i).ChildNodes(2).InnerText.Trim
            model.DateTijd = DateTime.ParseExact(xmlnode(i).ChildNodes(3).InnerText.Trim, "d/M/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
            model.Informatie = xmlnode(i).ChildNodes(4).InnerText.Trim
            If model.Informatie.ToLower <> "delete" Then
                Dim lokaalBestand As String = String.Format("{0}\{1}\{2}", locatie, model.Lokatie, model.Naam)
                ' Entries whose combined path leaves the install folder, for example through "..",
                ' are skipped.
                If Not IsInsideFolder(locatie, lokaalBestand) Then
                    Continue For
                End If
                If IO.File.Exists(lokaalBestand) Then
                    ' An existing file is queued only when the manifest date is later than its
                    ' local creation time. Missing files are always queued.
                    If model.DateTijd > IO.File.GetCreationTime(lokaalBestand) Then
                        _allFiles.Add(model)
                    End If
                Else
                    _allFiles.Add(model)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Both paths are normalised with GetFullPath, and the base is given exactly one trailing
    ''' separator. So C:\App matches C:\App\x.dll but not C:\App2\x.dll, and C:\App\..\Other\a.dll
    ''' resolves outside the base. The comparison ignores case.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal path As String) As Boolean
        Dim fullBase As String = IO.Path.GetFullPath(baseFolder & "\").TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Dim fullPath As String = IO.Path.GetFullPath(path)
        Return fullPath.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Expects locatie to end in "\" and map to be empty or end in "\". Any exception is swallowed,
    ''' so a failed backup or folder creation does not stop the download that follows.
    ''' </summary>
    Private Sub RenameIfPossible(ByVal locatie As String, ByVal map As String, ByVal naam As String)
        Try
            Dim totalNaam As String = String.Format("{0}{1}{2}", locatie, map, naam)
            If IO.File.Exists(totalNaam) Then
                Dim oldNaam As String = String.Format("{0}{1}OLD_{2}", locatie, map, naam)
                If IO.File.Exists(oldNaam) Then
                    IO.File.Delete(oldNaam)
                    ' An older OLD_ copy is removed first so that only one backup per file is
                    ' kept.
                    Txt_Status.Text = String.Format("{0}_OLD removed {1}{2}", naam, vbNewLine, Txt_Status.Text)
                End If
                Rename(totalNaam, String.Format("{0}\{1}\OLD_{2}", locatie, map, naam))
                Txt_Status.Text = String.Format("{0} renamed to OLD_{1}{2}{3}", naam, naam, vbNewLine, Txt_Status.Text)
            End If
            Dim MapNaam As String = String.Format("{0}{1}", locatie, map)
            If Not IO.Directory.Exists(MapNaam) Then
                IO.Directory.CreateDirectory(MapNaam)
                Txt_Status.Text = String.Format(" {0} {1}{2}{3}", createFolderText, map, vbNewLine, Txt_Status.Text)
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Each call reuses the shared _webClient and resets the bar that shows this single file's
    ''' progress.
    ''' </summary>
    Private Sub DownloadFile(ByVal url As String, ByVal fileNaam As String)
        ProgressBar1.Value = 0
        _webClient.DownloadFileAsync(New Uri(url), fileNaam)
    End Sub

    ''' <summary>
    ''' Shows the per-file percentage, plus the received and total byte counts, for the current
    ''' download.
    ''' </summary>
    Private Sub ProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)
        ProgressBar1.Value = e.ProgressPercentage
        Label1.Text = String.Format("{0} / {1}", e.BytesReceived, e.TotalBytesToReceive)
    End Sub

    ''' <summary>
    ''' A cancelled download returns without changing _finished. Only a completion with or without
    ''' an error ends the wait in GetFileFromWeb.
    ''' </summary>
    Private Sub DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        If e.Cancelled Then
            ProgressBar1.Value = 0
            Return
        End If
        If e.Error Is Nothing Then
            _finished = Klaar.Oke
        Else
            _finished = Klaar.Fout
        End If
    End Sub

    Private Sub EndDownload()
        ProgressBar1.Value = 0
        _webClient.CancelAsync()
    End Sub

    ''' <summary>
    ''' The buttons and checkbox are disabled before the update so that the location and shortcut
    ''' choice cannot change while it runs, and a second click cannot start another run.
    ''' </summary>
    Private Sub btnStartInstal_Click(sender As Object, e As EventArgs) Handles btnStartInstal.Click
        btnStartInstal.Enabled = False
        btnSelectLocationServicetool.Enabled = False
        ckbCreatedShortcutServicetool.Enabled = False
        ParUpdater()
    End Sub

    Private Sub btnSelectLocationServicetool_Click(sender As Object, e As EventArgs) Handles btnSelectLocationServicetool.Click
        OpenSelectFileWindow()
    End Sub

    ''' <summary>
    ''' The install location and its label change only when the dialog is confirmed with OK.
    ''' </summary>
    Public Sub OpenSelectFileWindow()
        Dim fileDialog As New FolderBrowserDialog
        fileDialog.ShowNewFolderButton = True
        fileDialog.Description = selectInstallLocationTitle

        If (fileDialog.ShowDialog = Windows.Forms.DialogResult.OK) Then
            _instalLocation = fileDialog.SelectedPath
            lblInstalLocation.Text = "'" + _instalLocation + "'"
        End If

    End Sub

End Class
