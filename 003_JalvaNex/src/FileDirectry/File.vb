' Helpers for text files and folders built on System.IO. WriteFile is the core writer: it either
' overwrites a file, or reads the whole existing content into memory and writes it back with the
' new text before or after it. StreamWriteFile feeds WriteFile with text read from a stream.
' ReadFile reads a file line by line, and GetAllFiles walks a folder tree recursively, which
' CreateCleanDirectory uses to empty a working folder. The remaining methods each wrap a single
' framework call for paths, copying or the current directory.
Namespace FileDirectry
Public Class File
#Region "関数"
    ''' <summary>
    ''' When no encoding is given, Encoding.Default is used for both reading and writing, so old
    ''' content is decoded and re-encoded the same way. The return value is never assigned, so
    ''' callers get Nothing in every case.
    ''' </summary>
    Public Function WriteFile(ByVal input As String, ByVal pWrtFilePath As String, Optional ByVal pSeekOrigin As IO.SeekOrigin = IO.SeekOrigin.End, Optional ByVal pReWrite As Boolean = False, Optional ByVal pEncoding As System.Text.Encoding = Nothing) As ErrObject
        Try
            Dim fsObj As IO.FileStream
            Dim strObj As IO.StreamWriter
            Dim srObj As IO.StreamReader
            Dim strMsg01 As String = ""
            Dim strMsg02 As String = ""
            Dim utf8En As System.Text.Encoding

            If pEncoding Is Nothing Then
                utf8En = System.Text.Encoding.Default
            Else
                utf8En = pEncoding
            End If

            ' pReWrite True replaces the whole file and ignores pSeekOrigin.
            If pReWrite Then

                '上書き
                strObj = New IO.StreamWriter(pWrtFilePath, False, utf8En)
                strMsg02 = input

            Else

                If IO.File.Exists(pWrtFilePath) Then

                    'ファイル読み込み
                    srObj = New IO.StreamReader(pWrtFilePath, utf8En)
                    strMsg01 = srObj.ReadToEnd()
                    srObj.Close()
                    srObj = Nothing

                End If

                ' OpenOrCreate keeps the old bytes. The full combined text is written from offset
                ' 0, so the old content is rewritten together with the new text rather than
                ' appended by seeking.
                fsObj = New IO.FileStream(pWrtFilePath, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite)
                strObj = New IO.StreamWriter(fsObj, utf8En)

                ' Example: the file holds "AB" and input is "X". Begin writes "XAB", and End
                ' writes "ABX".
                Select Case pSeekOrigin
                    Case IO.SeekOrigin.Begin

                        'ファイル先頭追加
                        strMsg02 = input & strMsg01

                    Case IO.SeekOrigin.End

                        'ファイル末尾追加
                        strMsg02 = strMsg01 & input

                    ' Only Begin and End are supported; SeekOrigin.Current throws here, after the
                    ' opened file is closed without writing through the StreamWriter, whose close
                    ' would write the encoding's preamble over the old bytes.
                    Case Else
                        fsObj.Close()
                        Throw New JalvaNex.ExceptionCus.MyException("サポート対象外オプションです。")
                End Select

            End If

            strObj.Write(strMsg02)
            strObj.Flush()
            strObj.Close()
            strObj = Nothing

            Exit Function

        Catch ex As System.Exception
            ' Errors are handed to a new MyException and are not rethrown.
            Dim myExp As New JalvaNex.ExceptionCus.MyException(Nothing, ex)
        End Try

    End Function
    ''' <summary>
    ''' Reads the stream to its end and ends every line with vbCrLf, so "a\nb" becomes "a\r\nb\r\n".
    ''' The result goes to WriteFile with its default encoding and no overwrite.
    ''' </summary>
    Public Function StreamWriteFile(ByVal pStream As System.IO.Stream, ByVal pWrtFilePath As String, Optional ByVal pSeekOrigin As IO.SeekOrigin = IO.SeekOrigin.End) As ErrObject
        Dim stmReader As New System.IO.StreamReader(pStream)
        Dim strLine As String = ""
        Dim strResul As String = ""
        ' An error raised here returns the Err object; on success the result is Nothing.
        On Error GoTo Err_Renamed
        While strLine IsNot Nothing
            strLine = stmReader.ReadLine()
            If strLine IsNot Nothing Then
                strResul += String.Concat(strLine, vbCrLf)
            End If
        End While
        WriteFile(strResul, pWrtFilePath, pSeekOrigin)
        Exit Function
Err_Renamed:
        Return Err()
    End Function
    ''' <summary>
    ''' The file is opened with OpenOrCreate, so a missing file is created empty and "" is returned.
    ''' </summary>
    Public Function ReadFile(ByVal pInputFilePath As String, Optional ByVal pSeekOrigin As IO.SeekOrigin = IO.SeekOrigin.Begin, Optional ByVal pEncoding As System.Text.Encoding = Nothing) As String

        Dim FileStream As New System.IO.FileStream(pInputFilePath, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite)
        Dim MySB As New System.Text.StringBuilder
        MySB.Length = 0
        Dim tmpStreamReader As System.IO.StreamReader
        Dim utf8En As System.Text.Encoding

        If pEncoding Is Nothing Then
            utf8En = System.Text.Encoding.Default
        Else
            utf8En = pEncoding
        End If

        tmpStreamReader = New System.IO.StreamReader(FileStream, utf8En)
        ' With SeekOrigin.Begin, reading starts at the first byte; with End, the position is the
        ' end of the file and nothing is read.
        tmpStreamReader.BaseStream.Seek(0, pSeekOrigin)
        While tmpStreamReader.Peek > -1

            ' Every line, including the last, gets vbCrLf, so a non-empty result always ends with
            ' a line break.
            MySB.Append(tmpStreamReader.ReadLine() & vbCrLf)

        End While
        ' Closing the reader also closes the FileStream beneath it.
        tmpStreamReader.Close()

        Dim fileContents As String = MySB.ToString()
        FileStream = Nothing
        '呼出し元変数に値を設定
        Return fileContents
    End Function
    Public Function SetCsvArray(ByVal pstrLine As String) As System.Array
        Dim arrLine() As String
        Dim strLine As String

        strLine = pstrLine
        ' A plain split with no quote handling: a,"b,c" gives three parts, and "a,,b" gives an
        ' empty middle element.
        arrLine = strLine.Split(",")
        SetCsvArray = arrLine
    End Function
    ''' <summary>
    ''' Returns the parent folder's full path; for example, C:\work\a.txt gives C:\work.
    ''' </summary>
    Public Function GetForlderPath_FromFullPath(ByVal pstrFullPath As String) As String
        Dim dir As System.IO.DirectoryInfo = System.IO.Directory.GetParent(pstrFullPath)
        Return dir.FullName
    End Function
    Public Function GetFileName_FromFullPath(ByVal pstrFullPath As String)

        ' For example, C:\work\a.txt gives a.txt; the path need not exist.
        Dim FileInfoObj As System.IO.FileInfo = New System.IO.FileInfo(pstrFullPath)

        Return FileInfoObj.Name

    End Function
    Public Sub CopyForlder(ByVal pFromPath As String, ByVal pToPath As String, ByVal p上書き As Boolean)
        ' p上書き is passed as the overwrite flag for files that already exist in the target.
        My.Computer.FileSystem.CopyDirectory(pFromPath, pToPath, p上書き)
    End Sub
    ''' <summary>
    ''' Depth first: the files of pFolder are added before those of its subfolders, all into the
    ''' caller's list, which must already exist.
    ''' </summary>
    Public Sub GetAllFiles(ByVal pFolder As String, ByVal pSearchPattern As String, ByRef pFiles As ArrayList)
        '対象のフォルダにあるファイルを取得し、結果に追加
        Dim files As String() = System.IO.Directory.GetFiles(pFolder, pSearchPattern)
        pFiles.AddRange(files)

        '対象フォルダにある各フォルダで再帰
        Dim dirs As String() = System.IO.Directory.GetDirectories(pFolder)
        Dim dir As String
        For Each dir In dirs
            GetAllFiles(dir, pSearchPattern, pFiles)
        Next dir
    End Sub
    Public Sub CreateCleanDirectory(ByVal pDir As String)

        If System.IO.Directory.Exists(pDir) = False Then
            '作業ディレクトリ作成
            System.IO.Directory.CreateDirectory(pDir)
        Else
            ' Files are deleted across the whole tree only when the top folder holds a file
            ' itself. Subfolders are kept, and a top folder whose files are all in subfolders is
            ' left untouched.
            Dim Length As Integer = New System.IO.DirectoryInfo(pDir).GetFiles().Length
            If Length > 0 Then
                Dim PrevFiles As New ArrayList
                '作業ディレクトリ内の古いファイルを削除する
                Me.GetAllFiles(pDir, "*.*", PrevFiles)
                Dim fileName As String
                For Each fileName In PrevFiles
                    System.IO.File.Delete(fileName)
                Next
            End If
        End If
    End Sub
    Public Function GetCurrentDir()
        Dim myCurrentDir As String
        ' This is the process-wide working directory, which relative paths such as
        ' .\HisK2Lib.Config in MyExceptionUI resolve against.
        myCurrentDir = System.IO.Directory.GetCurrentDirectory
        Return myCurrentDir
    End Function
    Public Sub SetCurrentDir(ByVal path As String)
        ' Changes the directory for the whole process, so relative paths used afterwards resolve
        ' against the new folder.
        System.IO.Directory.SetCurrentDirectory(path)
    End Sub
#End Region
End Class
End Namespace
