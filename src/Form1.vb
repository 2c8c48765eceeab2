' Watches a Hot Folder under the working directory for new .txt reports, pulls counter values out
' of lines at fixed positions around marker lines, and appends one semicolon-separated row per
' report to a CSV file named after the current date. At load the form creates the Hot Folder and
' CSV directories, clears any files left in Hot Folder, then configures the FileSystemWatcher. All
' later work happens in the Created handler: it waits until FileInUse reports the file free,
' parses it, writes the row and deletes the report. The shared state is the base path chemin, set
' once at load and read by every other method, so ScanRepertoire and effacetempspool rely on
' Form1_Load having run first. A report whose parsing throws is left in Hot Folder and removed at
' the next start.
Imports System.IO

Public Class Form1

    'Définit le chemin ou se trouve le dossier Hot Folder
    Dim chemin As String

    'Sert a arreter l'ecoute du repertoir surveillé
    Dim activation As Boolean

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to it. It raises nothing until
    ''' ScanRepertoire gives it a Path and turns EnableRaisingEvents on. No SynchronizingObject is
    ''' set, so its events arrive on a thread pool thread rather than the UI thread.
    ''' </summary>
    Private WithEvents myFsWatcher As New FileSystemWatcher

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs start-up in a fixed order. chemin must be set before anything builds a path from it,
    ''' and both folders must exist before the watcher points at Hot Folder. chemin comes from the
    ''' process working directory, not the executable's folder, so starting the program from another
    ''' directory moves both Hot Folder and CSV.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Définit le chemin ou se trouve le dossier Hot Folder
        chemin = Directory.GetCurrentDirectory & "\"

        'Verif que les dossiers de travaille sont présents
        If Not Directory.Exists(chemin & "Hot Folder") Then
            ' A folder created just now is empty, so only the Else branch needs to clear it.
            ' Reports left by an earlier run, including ones whose parsing failed, are deleted
            ' there without being read, because only files created after the watcher is enabled
            ' raise Created.
            Directory.CreateDirectory(chemin & "Hot Folder")
        Else
            effacetempspool()
        End If

        If Not Directory.Exists(chemin & "CSV") Then
            ' Holds the daily CSV files that the Created handler appends to; the handler assumes
            ' this folder exists.
            Directory.CreateDirectory(chemin & "CSV")
        End If

        'Afin de pouvoir modifier les composants du formulaire
        Control.CheckForIllegalCrossThreadCalls = False

        'bool pour démarrer le scan du repertoir
        activation = True

        'Gestionnaire d'évènement
        ScanRepertoire()

    End Sub

    'Fonction d'effacement du repertoir temporaire hot folder
    Sub effacetempspool()
        ' Deletes every plain file directly inside Hot Folder. GetFileSystemEntries also returns
        ' subdirectories, but File.Exists is False for a directory, so subdirectories and their
        ' contents stay.
        Dim sDirectory As String = chemin & "Hot Folder\"
        ' The Try wraps the whole loop, so the first file that cannot be deleted, for example one
        ' still held open, stops the loop. The remaining files are left in place and no message is
        ' shown.
        Try
            Dim astrFiles() As String = Directory.GetFileSystemEntries(sDirectory)
            Dim strFile As String
            Dim intIndex As Integer
            For intIndex = 0 To astrFiles.GetUpperBound(0)
                ' Only the name is kept and rejoined to the Hot Folder path, which gives back the
                ' same full path for entries that sit directly in that folder.
                strFile = IO.Path.GetFileName(astrFiles(intIndex))
                If File.Exists(chemin & "Hot Folder\" & strFile) Then File.Delete(chemin & "Hot Folder\" & strFile)
            Next
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Points the watcher at Hot Folder and enables it according to activation. Path is assigned
    ''' before EnableRaisingEvents because enabling a watcher that has no valid path throws. Calling
    ''' it again reapplies the same settings, and with activation False it stops events.
    ''' </summary>
    Public Sub ScanRepertoire()

        myFsWatcher.Path = chemin & "Hot Folder\"
        ' Reports in subfolders are ignored; only files created directly in Hot Folder reach the
        ' Created handler.
        myFsWatcher.IncludeSubdirectories = False
        ' Size in bytes of the buffer for change notifications the watcher has not yet delivered.
        ' A larger buffer lets a burst of new reports queue before the watcher overflows and drops
        ' events.
        myFsWatcher.InternalBufferSize = 819200
        ' Only names ending in .txt raise events, so other files dropped in Hot Folder are neither
        ' parsed nor deleted by the handler, though effacetempspool still removes them at the next
        ' start.
        myFsWatcher.Filter = "*.txt"
        ' Form1_Load sets activation to True just before calling this, so watching starts at load.
        myFsWatcher.EnableRaisingEvents = activation

    End Sub


    Private Sub myFsWatcher_delete(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles myFsWatcher.Deleted

    End Sub

    ''' <summary>
    ''' Turns one new report into one CSV row. It waits for the copy to finish and makes sure
    ''' today's CSV has its header. It then scans at most 340 lines with a line counter cpt2, fills
    ''' the 30 counters from lines at fixed offsets below the Full Color and Black marker lines, and
    ''' reads the serial number from the Serial no line. Counters never found keep their default of
    ''' 0. The report is deleted only after its row is appended.
    ''' </summary>
    Private Sub myFsWatcher_Created(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles myFsWatcher.Created
        'Compteurs couleur du premier bloc Full Color
        Dim C1L1, C1L2, C1L3, C1L4, C1L5, C1L6 As Long

        'Compteurs couleur du deuxième bloc
        Dim C2L1, C2L2, C2L3, C2L4, C2L5, C2L6 As Long

        'Compteurs couleur du troisième bloc
        Dim C3L1, C3L2, C3L3, C3L4, C3L5, C3L6 As Long

        'Compteurs noir du premier bloc Black
        Dim N1L1, N1L2, N1L3, N1L4 As Long

        'Compteurs noir du deuxième bloc
        Dim N2L1, N2L2, N2L3, N2L4 As Long

        'Compteurs noir du troisième bloc
        Dim N3L1, N3L2, N3L3, N3L4 As Long

        'Je recupère le nom du fichier appelant
        Dim nom As String = IO.Path.GetFileName(e.Name)

        'On vérifie s'il es utilisé par un autre processus (copy en cour)
        While FileInUse(chemin & "Hot Folder\" & nom) = True
        End While

        'Buffer du fichier TXT
        Dim srContenu As StreamReader
        Dim ligne As String
        Dim cpt2 As Integer = 0

        'J'ouvre mon fichier Texte
        srContenu = New StreamReader(chemin & "Hot Folder\" & nom)
        ' Stays empty when no Serial no line is read within the scan, and the row is then written
        ' with an empty first column.
        Dim numero_serie As String = "" 'Contiendra le numéro de série
        ' Set once the row is written. A report that could not be read stays in Hot Folder.
        Dim traite As Boolean = False

        'Variables pour le fichier CSV
        Dim BWSIZ1 As Long
        Dim BWSIZ2 As Long
        Dim BWSIZ3 As Long
        Dim CLRSIZ1 As Long
        Dim CLRSIZ2 As Long
        Dim CLRSIZ3 As Long
        ' Line number of the Full Color marker. Starting at 500, above the 340-line scan limit,
        ' keeps every LINE+n test false until a marker is found: LINE+1 = 501 can never equal a
        ' cpt2 that stops at 340.
        Dim LINE As Integer = 500
        ' Same role for the Black marker, with the same 500 start, so its offsets stay unreachable
        ' until the marker line is met.
        Dim LINEB As Integer = 500

        'Verfie si le fichier csv es présent ou pas
        If Not File.Exists(chemin & "CSV\" & DateTime.Now.ToString("yyyyMMdd") & ".csv") Then

            ' Today's file is named yyyyMMdd.csv from the local clock. When it does not exist yet
            ' it is created holding only the header row, so the first report of each day starts a
            ' new file.
            Dim file As System.IO.StreamWriter = System.IO.File.CreateText(chemin & "CSV\" & DateTime.Now.ToString("yyyyMMdd") & ".csv")

            ' The third block's sums fill the A3 pair, the second block's the A4 pair and the
            ' first block's the A5 pair, matching the order of values in the row appended after
            ' parsing.
            file.Write("Machine ID;A3 Couleur;A3 NB;A4 Couleur;A4 NB;A5 Couleur;A5 NB" & vbCrLf)
            file.Close()

        End If

        ' Any exception while parsing or appending lands in the Catch and leaves traite False.
        ' Examples are a line with too few tokens for the index used, or a token CLng cannot
        ' convert.
        Try

            With srContenu

                .BaseStream.Seek(0, SeekOrigin.Begin)

                ligne = srContenu.ReadLine()

                Do Until ligne Is Nothing
                    cpt2 = cpt2 + 1

                    ' InStr returns a 1-based position or 0, and any non-zero value counts as
                    ' True. Each line takes only the first branch that matches, and this marker
                    ' test comes first, so it wins over every offset test below.
                    If InStr(ligne, "Full Color    Size1") Then
                        LINE = cpt2
                        ' The five Replace calls shrink runs of spaces, widest first. For example,
                        ' a run of 10 spaces becomes 5 after the six-space pass (one group
                        ' replaced, four spaces left), then 1 after the five-space pass.
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ' Each .0000 becomes +, so splitting on + puts the text after the first
                        ' .0000 in VALtab(1). A line with no .0000 has no VALtab(1) and throws.
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        ' The counter is the third space-separated token of that text. For a tail
                        ' ' 345 678' the split gives '', '345', '678', so index 2 is 678.
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        C1L1 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINE + 1) Then
                        ' LINE+1 and LINE+2 are read the same way as the marker line. LINE+3 to
                        ' LINE+5 also accept the half-text fallback, giving six counters for the
                        ' first color block.
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        C1L2 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINE + 2) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        C1L3 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINE + 3) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))

                        'Si le compteur est mauvais
                        If InStr(Trim(VALtab(1)), " ") Then
                            Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                            C1L4 = CLng(valtab1(2))
                        Else
                            ' When the text after .0000 has no inner space, the value is the first
                            ' half of the trimmed text. For '12341234', long1 is 8 and Mid keeps 4
                            ' characters, giving 1234. long1 / 2 is a Double, so an odd length is
                            ' rounded when passed to Mid: 7 gives 3.5, which becomes 4.
                            Dim long1 As Integer = Len(Trim(VALtab(1)))
                            C1L4 = CLng(Mid(Trim(VALtab(1)), 1, long1 / 2))
                        End If


                    ElseIf cpt2 = (LINE + 4) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))

                        'Si le compteur est mauvais
                        If InStr(Trim(VALtab(1)), " ") Then
                            Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                            C1L5 = CLng(valtab1(2))
                        Else
                            Dim long1 As Integer = Len(Trim(VALtab(1)))
                            C1L5 = CLng(Mid(Trim(VALtab(1)), 1, long1 / 2))
                        End If


                    ElseIf cpt2 = (LINE + 5) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))

                        'Si le compteur est mauvais
                        If InStr(Trim(VALtab(1)), " ") Then
                            Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                            C1L6 = CLng(valtab1(2))
                        Else
                            Dim long1 As Integer = Len(Trim(VALtab(1)))
                            C1L6 = CLng(Mid(Trim(VALtab(1)), 1, long1 / 2))
                        End If


                    ElseIf cpt2 = (LINE + 7) Then
                        ' LINE+6 is skipped, so the second color block reads LINE+7 to LINE+12.
                        ' Its first two lines take the third token directly, and the last four
                        ' also accept the half-text fallback.
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        C2L1 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINE + 8) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        C2L2 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINE + 9) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))

                        'Si le compteur est mauvais
                        If InStr(Trim(VALtab(1)), " ") Then
                            Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                            C2L3 = CLng(valtab1(2))
                        Else
                            Dim long1 As Integer = Len(Trim(VALtab(1)))
                            C2L3 = CLng(Mid(Trim(VALtab(1)), 1, long1 / 2))
                        End If

                    ElseIf cpt2 = (LINE + 10) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))

                        'Si le compteur est mauvais
                        If InStr(Trim(VALtab(1)), " ") Then
                            Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                            C2L4 = CLng(valtab1(2))
                        Else
                            Dim long1 As Integer = Len(Trim(VALtab(1)))
                            C2L4 = CLng(Mid(Trim(VALtab(1)), 1, long1 / 2))
                        End If

                    ElseIf cpt2 = (LINE + 11) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))

                        'Si le compteur est mauvais
                        If InStr(Trim(VALtab(1)), " ") Then
                            Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                            C2L5 = CLng(valtab1(2))
                        Else
                            Dim long1 As Integer = Len(Trim(VALtab(1)))
                            C2L5 = CLng(Mid(Trim(VALtab(1)), 1, long1 / 2))
                        End If

                    ElseIf cpt2 = (LINE + 12) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))

                        'Si le compteur est mauvais
                        If InStr(Trim(VALtab(1)), " ") Then
                            Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                            C2L6 = CLng(valtab1(2))
                        Else
                            Dim long1 As Integer = Len(Trim(VALtab(1)))
                            C2L6 = CLng(Mid(Trim(VALtab(1)), 1, long1 / 2))
                        End If

                    ElseIf cpt2 = (LINE + 14) Then
                        ' LINE+13 is skipped, so the third color block is LINE+14 to LINE+19.
                        ' Again the first two lines are direct reads and the other four have the
                        ' fallback.
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        C3L1 = CLng(valtab1(2))


                    ElseIf cpt2 = (LINE + 15) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        C3L2 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINE + 16) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))

                        'Si le compteur est mauvais
                        If InStr(Trim(VALtab(1)), " ") Then
                            Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                            C3L3 = CLng(valtab1(2))
                        Else
                            Dim long1 As Integer = Len(Trim(VALtab(1)))
                            C3L3 = CLng(Mid(Trim(VALtab(1)), 1, long1 / 2))
                        End If


                    ElseIf cpt2 = (LINE + 17) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))

                        'Si le compteur est mauvais
                        If InStr(Trim(VALtab(1)), " ") Then
                            Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                            C3L4 = CLng(valtab1(2))
                        Else
                            Dim long1 As Integer = Len(Trim(VALtab(1)))
                            C3L4 = CLng(Mid(Trim(VALtab(1)), 1, long1 / 2))
                        End If

                    ElseIf cpt2 = (LINE + 18) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))

                        'Si le compteur est mauvais
                        If InStr(Trim(VALtab(1)), " ") Then
                            Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                            C3L5 = CLng(valtab1(2))
                        Else
                            Dim long1 As Integer = Len(Trim(VALtab(1)))
                            C3L5 = CLng(Mid(Trim(VALtab(1)), 1, long1 / 2))
                        End If

                    ElseIf cpt2 = (LINE + 19) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))

                        'Si le compteur est mauvais
                        If InStr(Trim(VALtab(1)), " ") Then
                            Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                            C3L6 = CLng(valtab1(2))
                        Else
                            Dim long1 As Integer = Len(Trim(VALtab(1)))
                            C3L6 = CLng(Mid(Trim(VALtab(1)), 1, long1 / 2))
                        End If

                    ElseIf InStr(ligne, "Black         Size1") Then
                        ' LINEB starts three black blocks of four lines each: LINEB to LINEB+3,
                        ' LINEB+5 to LINEB+8 and LINEB+10 to LINEB+13, with LINEB+4 and LINEB+9
                        ' skipped. This test sits after all Full Color offsets, so a Black marker
                        ' at LINE+1 to LINE+19, other than LINE+6 and LINE+13, is read as a color
                        ' line instead and LINEB stays 500.
                        LINEB = cpt2
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        N1L1 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINEB + 1) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        N1L2 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINEB + 2) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        N1L3 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINEB + 3) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        N1L4 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINEB + 5) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        N2L1 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINEB + 6) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        N2L2 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINEB + 7) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        N2L3 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINEB + 8) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))

                        'Si le compteur est mauvais
                        If InStr(Trim(VALtab(1)), " ") Then
                            Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                            N2L4 = CLng(valtab1(2))
                        Else
                            ' N2L4 is the only black counter that accepts the half-text fallback.
                            ' Every other black line must carry a third token after .0000.
                            Dim long1 As Integer = Len(Trim(VALtab(1)))
                            N2L4 = CLng(Mid(Trim(VALtab(1)), 1, long1 / 2))
                        End If

                    ElseIf cpt2 = (LINEB + 10) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        N3L1 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINEB + 11) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        N3L2 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINEB + 12) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        N3L3 = CLng(valtab1(2))

                    ElseIf cpt2 = (LINEB + 13) Then
                        ligne = ligne.Replace("      ", " ")
                        ligne = ligne.Replace("     ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        ligne = ligne.Replace(".0000", "+")
                        Dim VALtab() As String = ligne.Split(CChar("+"))
                        Dim valtab1() As String = VALtab(1).Split(CChar(" "))
                        N3L4 = CLng(valtab1(2))

                    ElseIf InStr(ligne, "Serial no") Then
                        ' The serial line gets its own space collapse and no .0000 handling.
                        ' VALtab(2) is the third space-separated token, which is the value when
                        ' the line begins with the two words Serial no. This is the last test in
                        ' the chain, so a Serial no line on any marker offset is never read, and
                        ' if several are read the last one wins.
                        ligne = ligne.Replace("          ", " ")
                        ligne = ligne.Replace("         ", " ")
                        ligne = ligne.Replace("        ", " ")
                        ligne = ligne.Replace("    ", " ")
                        ligne = ligne.Replace("   ", " ")
                        ligne = ligne.Replace("  ", " ")
                        Dim VALtab() As String = ligne.Split(CChar(" "))
                        numero_serie = VALtab(2)
                    End If

                    'Curseur dans le fichier
                    If cpt2 = 340 Then
                        Exit Do
                    Else
                        ligne = srContenu.ReadLine()
                    End If
                Loop

            End With

            'Calcul des valeurs pour le fichier csv
            BWSIZ1 = (N1L1 + N1L2 + N1L3 + N1L4)

            ' Each block's counters are summed into one color total and one black total; a block
            ' never found contributes 0.
            CLRSIZ1 = (C1L1 + C1L2 + C1L3 + C1L4 + C1L5 + C1L6)

            BWSIZ2 = (N2L1 + N2L2 + N2L3 + N2L4)

            CLRSIZ2 = (C2L1 + C2L2 + C2L3 + C2L4 + C2L5 + C2L6)

            BWSIZ3 = (N3L1 + N3L2 + N3L3 + N3L4)

            CLRSIZ3 = (C3L1 + C3L2 + C3L3 + C3L4 + C3L5 + C3L6)

            ' AppendAllText opens, writes and closes the CSV on each call, so no handle stays open
            ' between reports. The values are joined with ; in header column order, and the row
            ' ends with CR LF.
            File.AppendAllText(chemin & "CSV\" & DateTime.Now.ToString("yyyyMMdd") & ".csv", numero_serie & ";" & CLRSIZ3 & ";" & BWSIZ3 & ";" & CLRSIZ2 & ";" & BWSIZ2 & ";" & CLRSIZ1 & ";" & BWSIZ1 & vbCrLf)
            ' This line is reached only after the append succeeded. The Finally block reads the
            ' flag to decide whether the report may be deleted.
            traite = True

        Catch ee As Exception
            ' The message box is shown on the watcher's event thread and blocks this handler until
            ' it is dismissed. The handler then leaves with the report still in Hot Folder.
            MsgBox("Une erreur s'est produite lors du traitement")
            srContenu.Close()
            Exit Sub

        Finally
            ' The reader is closed on every path and before the delete below, so the handler no
            ' longer holds the file when it removes it.
            srContenu.Close()

            ' Finally still runs after the Exit Sub in the Catch, so the report is deleted only
            ' once its row was written.
            If traite AndAlso File.Exists(chemin & "Hot Folder\" & nom) Then
                File.Delete(chemin & "Hot Folder\" & nom)
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Reports whether sFile can be opened for exclusive read-write access. A missing file returns
    ''' False, as does a file that opens. Any failure to open, such as another process still writing
    ''' the file, returns True. The Created handler loops on this with no pause until it returns
    ''' False.
    ''' </summary>
    Public Function FileInUse(ByVal sFile As String) As Boolean
        FileInUse = False

        If File.Exists(sFile) Then
            Dim nFileNum As Short

            Try
                'Open the file
                nFileNum = FreeFile()
                ' OpenShare.LockReadWrite asks for sole access, so the open fails while any other
                ' handle on the file is open. FreeFile supplies an unused file number for the
                ' FileOpen call.
                FileOpen(nFileNum, sFile, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                ' The file is closed at once, since the open only tests access and nothing is
                ' read.
                FileClose(nFileNum)

            Catch
                'File is being accessed by another user
                FileInUse = True
            End Try
        End If
    End Function

End Class
