Imports System.Reflection
Imports System.Xml
Imports AzureBootloader

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets a fresh, empty temp folder, because xUnit builds a new instance of the class for
''' every test; parallel runs are off since tests change the process-wide current directory and the
''' WEBORG variable.
''' </summary>
Public Class FormTests
    Private ReadOnly _folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName

    ''' <summary>
    ''' Calls a non-public instance method of Form1 by name and returns its result as Object; a
    ''' misspelt name makes GetMethod return Nothing, so the call fails with NullReferenceException.
    ''' </summary>
    Private Shared Function CallPrivate(form As Form1, name As String, ParamArray args() As Object) As Object
        Return GetType(Form1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
    End Function

    ''' <summary>
    ''' Gives a non-public instance field of Form1, so tests can seed or read the form's state
    ''' directly.
    ''' </summary>
    Private Shared Function Field(name As String) As FieldInfo
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function

    <Fact>
    Public Sub WindowOpensShowingTheCurrentFolderAsInstallLocation()
        ' Must come before the form is built, since the expected install location is this folder
        ' in quotes.
        Directory.SetCurrentDirectory(_folder)
        Using form As New Form1
            form.Show()
            Assert.Equal("'" & _folder & "'", form.Controls("lblInstalLocation").Text)
            Assert.Equal("Start installeren", form.Controls("btnStartInstal").Text)
            Assert.Equal("Selecteer installeer locatie", form.Controls("btnSelectLocationServicetool").Text)
            Assert.Equal("Installeer locatie ID servicetool", form.Controls("lblInstalLocationText").Text)
        End Using
    End Sub

    <Fact>
    Public Sub HasNoConnectivityWhenNothingListensAtWebOrg()
        ' The port was free when probed, so nothing should answer there.
        Environment.SetEnvironmentVariable("WEBORG", UpdateTests.UnusedAddress())
        Using form As New Form1
            Assert.False(CallPrivate(form, "HasConnectivity"))
        End Using
    End Sub

    <Fact>
    Public Sub MissingServiceToolIsReportedInTheStatusBox()
        Using form As New Form1
            ' The folder is empty, so there is no service tool to start and the status box should
            ' get the problem text.
            Field("_instalLocation").SetValue(form, _folder)
            CallPrivate(form, "StartServiceTool")
            Assert.StartsWith("Problemen tijdens het opstarten", form.Controls("Txt_Status").Text)
        End Using
    End Sub

    <Fact>
    Public Sub CurrentVersionIsZeroWithoutLocalInfoElseItsFirstLine()
        Using form As New Form1
            Field("_instalLocation").SetValue(form, _folder)
            Assert.Equal("0", CallPrivate(form, "HuidigeParVersie"))
            ' Only the first line counts here: '7', followed by XML.
            File.WriteAllText(Path.Combine(_folder, "Info.xml"), "7" & vbNewLine & "<Release />")
            Assert.Equal("7", CallPrivate(form, "HuidigeParVersie"))
        End Using
    End Sub

    <Fact>
    Public Sub LocalFileNewerThanItsEntryIsNotChosen()
        File.WriteAllText(Path.Combine(_folder, "Nieuw.txt"), "lokaal")
        Dim doc As New XmlDocument
        ' The entry is dated 2000, older than the file just written, so it must not land in
        ' _allFiles.
        doc.LoadXml("<R><Files><Id>1</Id><Naam>Nieuw.txt</Naam><Lokatie>\</Lokatie><Datum>1/1/2000 00:00:00</Datum><Informatie /></Files></R>")
        Using form As New Form1
            CallPrivate(form, "BepaalAanpassen", _folder, doc.GetElementsByTagName("Files"))
            Assert.Empty(DirectCast(Field("_allFiles").GetValue(form), IList))
        End Using
    End Sub
End Class
