''' <summary>
''' Copies dropped paths to the clipboard or renames them with a timestamp, choosing the action from
''' the lowercased name of its own executable. Main gathers the command-line arguments after the
''' program path, sorts them, and hands them to one mode branch. Two copy modes list the paths
''' themselves. Two others walk folders recursively through ListFiles, ListFilesfind or
''' ListFilesfindext, which all append full paths to a list the caller owns. The rename mode changes
''' each file or folder name in place.
''' </summary>
Module Module1

    <STAThread()>
    Sub main()

        ' The exact lowercased file name is checked here, but the branches below test the whole
        ' lowercased path with Contains.
        Dim appname As String = LCase(IO.Path.GetFileName(Application.ExecutablePath))

        If appname <> "windowexecopypath.exe" And _
                appname <> "windowexecopyname.exe" And _
                appname <> "windowexecopypathsearch.exe" And _
                appname <> "windowexerename.exe" And _
                appname <> "windowexecopypathsub.exe" Then
            MsgBox("Unknown filename.")
            Exit Sub
        End If

        ' Element zero is the program's own path. With no further arguments, Length is 1 and
        ' nothing happens.
        Dim args As String() = System.Environment.GetCommandLineArgs()

        If args.Length > 1 Then

            Dim count As Integer = 0
            Dim args_sort As New List(Of String)

            ' count skips only the first element, so args_sort holds just the user's paths.
            ' Sorting them makes the clipboard order independent of the order the shell passed
            ' them in.
            For Each arg As String In args
                If count > 0 Then
                    args_sort.Add(arg)
                End If
                count = count + 1
            Next

            args_sort.Sort()

            '変数（クリップボードセット用）
            Dim lst_file As New List(Of String)
            Dim lst_folder As New List(Of String)

            ' The path-copy mode puts full paths on the clipboard, with folders first and files
            ' after them.
            If LCase(Application.ExecutablePath).Contains("windowexecopypath.exe") Then

                '実行パスがwindowexecopypath.exeが含まれていれば

                For Each fn As String In args_sort
                    ' Every path that is not an existing file counts as a folder. Folders are
                    ' listed first and files after them.
                    If IO.File.Exists(fn) Then
                        lst_file.Add(fn)
                    Else
                        lst_folder.Add(fn)
                    End If
                Next

                'ファイルとフォルダの表示の間に空白行追加
                Dim blank As String = ""
                ' The separator is a single line break, so the last folder and first file land on
                ' consecutive lines. For folder "A" and files "b", "c", the result is "A", "b",
                ' "c" on three lines. Without the separator, it would read "Ab".
                If lst_file.Count > 0 And lst_folder.Count > 0 Then
                    blank = vbNewLine
                End If

                'ファイルをクリップボードにセット（ファイルのフルパス）
                Clipboard.SetDataObject(String.Join(vbNewLine, lst_folder.ToArray) + blank + String.Join(vbNewLine, lst_file.ToArray), True)

            ElseIf LCase(Application.ExecutablePath).Contains("windowexecopypathsub.exe") Then

                '実行パスがwindowexecopypathsub.exeが含まれていれば

                For Each fn As String In args_sort
                    ' Arguments that are not existing directories are ignored. Each folder is
                    ' searched to any depth, and the full paths of its files are appended to
                    ' lst_file.
                    If IO.Directory.Exists(fn) Then

                        Dim dir_info As New IO.DirectoryInfo(fn)
                        ListFiles(lst_file, "*.*", dir_info)
                    End If
                Next


                'フォルダ内のファイル一覧表示されない場合は終了
                If lst_file.Count = 0 Then
                    MsgBox("Nothing")
                    Exit Sub
                End If

                'ファイルをクリップボードにセット（ファイルのフルパス）
                Clipboard.SetDataObject(String.Join(vbNewLine, lst_file.ToArray), True)

            ElseIf LCase(Application.ExecutablePath).Contains("windowexecopypathsearch.exe") Then

                '実行パスがwindowexecopypathsearch.exeが含まれていれば

                'フォーム表示
                Form1.ShowDialog()

                If Form1.TextBox1.Text.Length = 0 Then
                    Exit Sub
                End If

                For Each fn As String In args_sort
                    If IO.Directory.Exists(fn) Then

                        Dim dir_info As New IO.DirectoryInfo(fn)
                        ' A leading dot selects extension matching. ".TXT" becomes "TXT", which
                        ' matches "a.b.txt" because only the part after the last dot is compared,
                        ' ignoring case. Any other text is a case-insensitive substring match on
                        ' the file name alone.
                        If Left(Form1.TextBox1.Text, 1) = "." Then
                            ListFilesfindext(lst_file, "*.*", dir_info, Form1.TextBox1.Text.Substring(1, Form1.TextBox1.Text.Length - 1))
                        Else
                            ListFilesfind(lst_file, "*.*", dir_info, Form1.TextBox1.Text)
                        End If
                    End If
                Next


                'フォルダ内のファイル一覧表示されない場合は終了
                If lst_file.Count = 0 Then
                    MsgBox("Nothing")
                    Exit Sub
                End If

                'ファイルをクリップボードにセット（ファイルのフルパス）
                Clipboard.SetDataObject(String.Join(vbNewLine, lst_file.ToArray), True)

            ElseIf LCase(Application.ExecutablePath).Contains("windowexerename.exe") Then

                For Each fn As String In args_sort

                    '文字判定
                    If fn.Length <> 0 Then

                        ' The time is taken once for each argument, so consecutive items can
                        ' receive different seconds.
                        Dim dtNow As DateTime = DateAndTime.Now

                        If IO.File.Exists(fn) Then

                            Dim new_fn As String = IO.Path.GetFileNameWithoutExtension(fn)
                            Dim extension As String = IO.Path.GetExtension(fn)
                            ' A name that already ends in "_" plus six underscore-separated digit
                            ' groups has that suffix replaced, so repeated renames do not pile up
                            ' timestamps. Otherwise the suffix is appended, so "report.txt"
                            ' becomes "report_" plus the time as yyyy_MM_dd_HH_mm_ss plus ".txt".
                            Dim reg As New Text.RegularExpressions.Regex("_\d{4}_\d{2}_\d{2}_\d{2}_\d{2}_\d{2}$")
                            If reg.IsMatch(new_fn) Then

                                new_fn = Text.RegularExpressions.Regex.Replace(new_fn, "_\d{4}_\d{2}_\d{2}_\d{2}_\d{2}_\d{2}$", dtNow.ToString("_yyyy_MM_dd_HH_mm_ss"))
                                Try


                                    ' RenameFile takes only the new name, not a path, so the file
                                    ' stays in its folder. On failure, the message is shown and
                                    ' Exit For skips all remaining arguments.
                                    My.Computer.FileSystem.RenameFile(fn, new_fn + extension)
                                Catch ex As Exception
                                    MsgBox(ex.Message)
                                    Exit For
                                End Try

                            Else

                                Try
                                    My.Computer.FileSystem.RenameFile(fn, new_fn + "_" + dtNow.ToString("yyyy_MM_dd_HH_mm_ss") + extension)
                                Catch ex As Exception
                                    MsgBox(ex.Message)
                                    Exit For
                                End Try

                            End If
                        ElseIf IO.Directory.Exists(fn) Then

                            ' The last backslash-separated part is the folder's own name. Unlike
                            ' the file case, the timestamp pattern is tested against the full path
                            ' fn.
                            Dim tmp As String() = Split(fn, "\")
                            Dim dirnm As String = tmp(tmp.Length - 1)

                            Dim reg As New Text.RegularExpressions.Regex("_\d{4}_\d{2}_\d{2}_\d{2}_\d{2}_\d{2}$")
                            If reg.IsMatch(fn) Then
                                Try
                                    My.Computer.FileSystem.RenameDirectory(fn, Text.RegularExpressions.Regex.Replace(dirnm, "_\d{4}_\d{2}_\d{2}_\d{2}_\d{2}_\d{2}$", dtNow.ToString("_yyyy_MM_dd_HH_mm_ss")))
                                Catch ex As Exception
                                    ' A failed folder rename only shows the message, and the loop
                                    ' continues with the next argument.
                                    MsgBox(ex.Message)
                                End Try
                            Else
                                Try
                                    My.Computer.FileSystem.RenameDirectory(fn, dirnm + dtNow.ToString("_yyyy_MM_dd_HH_mm_ss"))
                                Catch ex As Exception
                                    MsgBox(ex.Message)
                                End Try
                            End If

                        End If
                    End If
                Next
            Else

                ' This branch copies only the last path component, again folders first and then
                ' files.
                For Each fn As String In args_sort
                    If IO.File.Exists(fn) Then
                        lst_file.Add(IO.Path.GetFileName(fn))
                    Else
                        lst_folder.Add(IO.Path.GetFileName(fn))
                    End If
                Next

                'ファイルとフォルダの表示の間に空白行追加
                Dim blank As String = ""
                If lst_file.Count > 0 And lst_folder.Count > 0 Then
                    blank = vbNewLine
                End If

                Clipboard.SetDataObject(String.Join(vbNewLine, lst_folder.ToArray) + blank + String.Join(vbNewLine, lst_file.ToArray), True)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Recursive, depth-first listing: each folder's own files are added before its subfolders are
    ''' visited. Any exception, such as denied access, silently ends the walk of that folder and its
    ''' remaining subfolders. Entries already added stay in lst.
    ''' </summary>
    Private Sub ListFiles( _
        ByVal lst As List(Of String), _
        ByVal pattern As String, _
        ByVal dir_info As System.IO.DirectoryInfo)

        Try
            For Each file_info As IO.FileInfo In _
                dir_info.GetFiles(pattern)

                lst.Add(file_info.FullName)
            Next file_info
            For Each sub_dir_info As System.IO.DirectoryInfo In _
                dir_info.GetDirectories()

                ListFiles(lst, pattern, sub_dir_info)
            Next sub_dir_info

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same walk as ListFiles, but a file is kept only when its name contains findname, ignoring
    ''' case. An empty findname would match every file, although Main exits before calling this with
    ''' empty text.
    ''' </summary>
    Private Sub ListFilesfind( _
        ByVal lst As List(Of String), _
        ByVal pattern As String, _
        ByVal dir_info As System.IO.DirectoryInfo, _
        ByVal findname As String)

        Try


            Dim fnm As String
            For Each file_info As IO.FileInfo In _
                dir_info.GetFiles(pattern)

                fnm = IO.Path.GetFileName(file_info.FullName)

                If LCase(fnm).Contains(LCase(findname)) Then
                    lst.Add(file_info.FullName)
                End If
            Next file_info
            For Each sub_dir_info As System.IO.DirectoryInfo In _
                dir_info.GetDirectories()

                ListFilesfind(lst, pattern, sub_dir_info, findname)
            Next sub_dir_info

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' findname arrives without its leading dot. Files whose names have no dot are never matched.
    ''' The extension is everything after the last dot, so "archive.tar.gz" has the extension "gz".
    ''' </summary>
    Private Sub ListFilesfindext( _
        ByVal lst As List(Of String), _
        ByVal pattern As String, _
        ByVal dir_info As System.IO.DirectoryInfo, _
        ByVal findname As String)

        Try


            Dim fnm As String
            Dim ext As String

            For Each file_info As IO.FileInfo In _
                dir_info.GetFiles(pattern)

                fnm = IO.Path.GetFileName(file_info.FullName)

                If fnm.Contains(".") Then
                    ext = fnm.Substring(fnm.LastIndexOf(".") + 1)

                    If LCase(ext) = LCase(findname) Then
                        lst.Add(file_info.FullName)
                    End If
                End If
            Next file_info
            For Each sub_dir_info As System.IO.DirectoryInfo In _
                dir_info.GetDirectories()

                ListFilesfindext(lst, pattern, sub_dir_info, findname)
            Next sub_dir_info

        Catch ex As Exception
        End Try
    End Sub

End Module
