''' <summary>
''' One class, so the tests run one after another: they share the display and its clipboard.
''' </summary>
Public Class JobTests

    ''' <summary>Makes the files in a new folder (a name ending in "/" is a folder) and returns the folder.</summary>
    Private Shared Function Tree(ByVal ParamArray names As String()) As String
        Dim dir As String = NewFolder()
        For Each name As String In names
            ' GetDirectoryName of "dir/folder/" is "dir/folder", so a folder name creates that
            ' folder itself; for "sub/B.TXT" it creates "sub" first, and for a plain name it is
            ' the existing folder.
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(dir, name)))
            ' Files are written empty, since the jobs under test only look at names and paths.
            If Not name.EndsWith("/") Then File.WriteAllText(Path.Combine(dir, name), "")
        Next
        Return dir
    End Function

    Private Shared Function Sorted(ByVal lines As IEnumerable(Of String)) As String()
        ' Ordinal order gives one fixed, culture-free order, so two lists can be compared whatever
        ' order the program wrote them in.
        Return lines.OrderBy(Function(line) line, StringComparer.Ordinal).ToArray()
    End Function

    <Fact>
    Sub RenameAddsOrReplacesTheTimestampOfFilesAndFolders()
        Dim dir As String = Tree("a.txt", "b_2001_02_03_04_05_06.txt", "folder/")
        ' One second is taken off the start because the stamp keeps only whole seconds and may
        ' fall before the exact start time.
        Dim start As Date = Date.Now.AddSeconds(-1)
        Run("windowexerename.exe", Path.Combine(dir, "a.txt"), Path.Combine(dir, "b_2001_02_03_04_05_06.txt"),
            Path.Combine(dir, "folder").Replace("/", "\"))
        Dim names As String = String.Join("|", Sorted(Directory.GetFileSystemEntries(dir).Select(AddressOf Path.GetFileName)))
        ' Each group is "_" plus 19 digits or underscores, as in "_2001_02_03_04_05_06". With "b"
        ' allowed only one stamp, its old stamp must have been replaced, not kept.
        Dim m As Match = Regex.Match(names, "^a(_[\d_]{19})\.txt\|b(_[\d_]{19})\.txt\|folder(_[\d_]{19})$")
        Assert.True(m.Success, names)
        For g As Integer = 1 To 3
            Assert.InRange(Date.ParseExact(m.Groups(g).Value, "_yyyy_MM_dd_HH_mm_ss", Nothing), start, Date.Now)
        Next
    End Sub

    <Fact>
    Sub AnyOtherNameShowsUnknownFilenameAndChangesNothing()
        Dim dir As String = Tree("a.txt")
        ' A known text lets the test show that the clipboard was left unchanged while the message
        ' box is up.
        PutOnClipboard("before")
        Dim shown = Dismiss(Start("other.exe", Path.Combine(dir, "a.txt")))
        Assert.Contains("Unknown filename.", shown.Message)
        Assert.Equal("before", shown.Clipboard)
        ' The folder still holds only a.txt, unrenamed.
        Assert.Equal({Path.Combine(dir, "a.txt")}, Directory.GetFileSystemEntries(dir))
    End Sub

    <Fact>
    Sub CopyPathPutsFoldersFirstThenFilesEachSorted()
        Dim dir As String = Tree("a.txt", "b.txt", "sub/")
        Run("windowexecopypath.exe", Path.Combine(dir, "b.txt"), Path.Combine(dir, "sub"), Path.Combine(dir, "a.txt"))
        ' The "sub" folder comes before both files, lines are joined by CRLF, and there is no
        ' trailing line break.
        Assert.Equal(Path.Combine(dir, "sub") & vbCrLf & Path.Combine(dir, "a.txt") & vbCrLf & Path.Combine(dir, "b.txt"), Clipboard.GetText())
    End Sub

    <Fact>
    Sub CopyNamePutsFolderNamesFirstThenFileNamesEachSorted()
        Dim dir As String = Tree("a.txt", "b.txt", "sub/")
        Run("windowexecopyname.exe", Path.Combine(dir, "b.txt"), Path.Combine(dir, "sub"), Path.Combine(dir, "a.txt"))
        Assert.Equal("sub" & vbCrLf & "a.txt" & vbCrLf & "b.txt", Clipboard.GetText())
    End Sub

    <Fact>
    Sub CopyPathSubListsEveryFileUnderTheFolders()
        ' The tree nests up to three levels and includes a file without an extension ("y").
        Dim dir As String = Tree("one/x.txt", "one/n/y", "one/n/m/z.txt", "two/w.txt", "two/k/v.txt")
        Run("windowexecopypathsub.exe", Path.Combine(dir, "two"), Path.Combine(dir, "one"))
        ' Only the set of paths is checked, so both sides are sorted first.
        Assert.Equal(Sorted(Directory.GetFiles(dir, "*", SearchOption.AllDirectories)), Sorted(Split(Clipboard.GetText(), vbCrLf)))
    End Sub

    <Fact>
    Sub CopyPathSubOnAnEmptyFolderShowsNothingAndLeavesTheClipboard()
        PutOnClipboard("before")
        Dim shown = Dismiss(Start("windowexecopypathsub.exe", NewFolder()))
        Assert.Contains("Nothing", shown.Message)
        Assert.Equal("before", shown.Clipboard)
    End Sub

    ''' <summary>
    ''' "B.TXT" tests case, "c.txt.bak" has ".txt" only inside its name, and "nodot" has no
    ''' extension.
    ''' </summary>
    Private Shared ReadOnly SearchTree As String() = {"a.txt", "sub/B.TXT", "c.txt.bak", "report.docx", "nodot"}

    ''' <summary>Starts the search job on the folder, types the text into Form1 and presses Return.</summary>
    Private Shared Function Search(ByVal dir As String, ByVal text As String) As Process
        Dim p As Process = Start("windowexecopypathsearch.exe", dir)
        Focus("Form1")
        If text.Length > 0 Then Xdotool("type " & text)
        Xdotool("key Return")
        Return p
    End Function

    <Fact>
    Sub SearchCopiesFilesOfTheExtensionOrWithThePartOfTheName()
        Dim dir As String = Tree(SearchTree)
        Ended(Search(dir, ".txt"))
        ' ".txt" finds a.txt and sub/B.TXT in any case and in subfolders, but not c.txt.bak.
        Assert.Equal(Sorted({Path.Combine(dir, "a.txt"), Path.Combine(dir, "sub/B.TXT")}), Sorted(Split(Clipboard.GetText(), vbCrLf)))
        Ended(Search(dir, "rEp"))
        ' Only report.docx holds "rep" in any case, so the clipboard holds a single path.
        Assert.Equal(Path.Combine(dir, "report.docx"), Clipboard.GetText())
    End Sub

    <Fact>
    Sub SearchOnAnEmptyBoxOrWithoutMatchLeavesTheClipboard()
        Dim dir As String = Tree(SearchTree)
        PutOnClipboard("before")
        ' An empty box ends the program with no message box, so Ended is enough here.
        Ended(Search(dir, ""))
        Assert.Equal("before", Clipboard.GetText())
        ' No name holds "zzz", so a message box is expected and must be dismissed.
        Dim shown = Dismiss(Search(dir, "zzz"))
        Assert.Contains("Nothing", shown.Message)
        Assert.Equal("before", shown.Clipboard)
    End Sub

End Class
