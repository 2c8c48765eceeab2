Imports System.IO

''' <summary>
''' Each test shows a Form1 with a fresh temporary current directory, as the program does at start.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ReadOnly dossier As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ReadOnly ancien As String = Directory.GetCurrentDirectory()
    ReadOnly forms As New List(Of Form1)

    Public Sub New()
        Directory.CreateDirectory(dossier)
        Directory.SetCurrentDirectory(dossier)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In forms
            f.Close()
        Next
        Directory.SetCurrentDirectory(ancien)
    End Sub

    Private Function Start() As Form1
        Dim f As New Form1
        forms.Add(f)
        f.Show()
        Return f
    End Function

    ''' <summary>A report in the layout the handler reads: colour counters of block b hold b and
    ''' black counters of block b hold 10 * b. Index 1 + k is colour offset k, 22 + k black offset k.</summary>
    Private Shared Function Report(serial As String) As List(Of String)
        Dim lines As New List(Of String) From {"Serial no " & serial}
        For block = 1 To 3
            For size = 1 To 6
                lines.Add(If(block = 1 And size = 1, "Full Color    ", "") & "Size" & size & "      1.0000      7      " & block & ".0000")
            Next
            lines.Add("")
        Next
        For block = 1 To 3
            For size = 1 To 4
                lines.Add(If(block = 1 And size = 1, "Black         ", "") & "Size" & size & "      1.0000      7      " & 10 * block & ".0000")
            Next
            lines.Add("")
        Next
        Return lines
    End Function

    ''' <summary>Writes a report beside Hot Folder and moves it in whole, returning its path there.</summary>
    Private Function Put(name As String, lines As List(Of String)) As String
        Dim report = Path.Combine(dossier, "Hot Folder", name)
        File.WriteAllLines(Path.Combine(dossier, name), lines)
        File.Move(Path.Combine(dossier, name), report)
        Return report
    End Function

    ''' <summary>Moves a report into Hot Folder and waits until it is gone and the CSV has grown.</summary>
    Private Function Drop(name As String, lines As List(Of String)) As String()
        Dim csv = Path.Combine(dossier, "CSV")
        Dim rows = Directory.GetFiles(csv).Select(Function(c) File.ReadAllLines(c).Length).DefaultIfEmpty(1).First()
        Dim report = Put(name, lines)
        Dim limit = DateTime.Now.AddSeconds(20)
        Do While DateTime.Now < limit
            Dim files = Directory.GetFiles(csv)
            If Not File.Exists(report) AndAlso files.Length = 1 Then
                Dim written = File.ReadAllLines(files(0))
                If written.Length > rows Then Return written
            End If
            Threading.Thread.Sleep(100)
        Loop
        Throw New TimeoutException(name & " gave no CSV row")
    End Function

    <Fact>
    Public Sub Start_MakesTheFoldersThenClearsOldReports()
        Start()
        Assert.True(Directory.Exists(Path.Combine(dossier, "Hot Folder")))
        Assert.True(Directory.Exists(Path.Combine(dossier, "CSV")))

        File.WriteAllText(Path.Combine(dossier, "Hot Folder", "old.txt"), "old")
        Directory.CreateDirectory(Path.Combine(dossier, "Hot Folder", "sub"))
        Start()
        Assert.False(File.Exists(Path.Combine(dossier, "Hot Folder", "old.txt")))
        Assert.True(Directory.Exists(Path.Combine(dossier, "Hot Folder", "sub")))
    End Sub

    <Fact>
    Public Sub Quitter_ClosesTheForm()
        Dim f = Start()
        CType(f.Controls("Button1"), Button).PerformClick()
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub Reports_BecomeOneRowEachUnderOneHeader()
        Start()
        Drop("a.txt", Report("AAA"))
        Dim rows = Drop("b.txt", Report("BBB"))
        Assert.Equal({"Machine ID;A3 Couleur;A3 NB;A4 Couleur;A4 NB;A5 Couleur;A5 NB",
                      "AAA;18;120;12;80;6;40", "BBB;18;120;12;80;6;40"}, rows)
        Assert.Empty(Directory.GetFiles(Path.Combine(dossier, "Hot Folder")))
    End Sub

    <Fact>
    Public Sub CounterWithNoInnerSpace_GivesTheFirstHalfOfItsDigits()
        Start()
        Dim lines = Report("AAA")
        lines(1 + 3) = "Size4      1.0000      12341234.0000"
        lines(22 + 8) = "Size4      1.0000      12341234.0000"
        Assert.Equal("AAA;18;120;12;1294;1239;40", Drop("a.txt", lines).Last())
    End Sub

    <Fact>
    Public Sub UnreadableReport_AddsNoRowAndStaysInHotFolder()
        Start()
        Dim lines = Report("BAD")
        lines(1) = "Full Color    Size1      1.0      7      1.0"
        Dim bad = Put("bad.txt", lines)
        ' The error message box blocks the watcher until its OK is clicked.
        Dim box As Form = Nothing
        Dim limit = DateTime.Now.AddSeconds(20)
        Do While box Is Nothing AndAlso DateTime.Now < limit
            Threading.Thread.Sleep(100)
            box = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(f) Not TypeOf f Is Form1)
        Loop
        box.Invoke(Sub() box.Close())
        ' The watcher handles the next report only once it is done with this one.
        Assert.Equal(2, Drop("a.txt", Report("AAA")).Length)
        Assert.True(File.Exists(bad))
    End Sub

    <Fact>
    Public Sub ReportWithNoCounters_GivesZerosAndNoSerial()
        Start()
        Assert.Equal(";0;0;0;0;0;0", Drop("a.txt", New List(Of String) From {"nothing"}).Last())
    End Sub
End Class
