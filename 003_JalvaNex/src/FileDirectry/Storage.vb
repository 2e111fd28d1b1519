' Stores string values as named files in the current user's isolated storage for the application
' domain, so no file path is needed. Each method opens the store, does one write, read or delete
' by file name, and disposes the store. ReadStorage and DeleteStorage expect a file that
' WrtStorage created.
Imports System.IO
Imports System.IO.IsolatedStorage
Namespace FileDirectry
Public Class Storage
    Public Sub WrtStorage(ByVal pFileName As String, ByVal pValue As String)
        Dim isoFile As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForDomain()

        ' ファイルサイズを指定しない場合(not reserve space)
        Dim stream As New IsolatedStorageFileStream(pFileName, FileMode.Create, FileAccess.Write, isoFile)

        ' A StreamWriter without an encoding writes UTF-8, which the StreamReader in ReadStorage
        ' also reads by default.
        Dim writer As New StreamWriter(stream)
        ' Create empties an existing file, so no tail of a longer old value is left.
        writer.BaseStream.Seek(0, SeekOrigin.Begin)
        writer.Write(pValue)

        writer.Close()
        stream.Close()
        isoFile.Dispose()
    End Sub
    Public Function ReadStorage(ByVal pFileName As String) As String
        Dim isoFile As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForDomain()

        Dim readStr As String = ""

        ' FileMode.Open requires the file to exist.
        Dim stream As New IsolatedStorageFileStream(pFileName, FileMode.Open, FileAccess.Read, isoFile)
        Dim reader As New StreamReader(stream)

        readStr = reader.ReadToEnd()

        reader.Close()
        stream.Close()
        isoFile.Dispose()

        Return readStr
    End Function
    Public Sub DeleteStorage(ByVal pFileName As String)
        Dim isoFile As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForDomain()
        isoFile.DeleteFile(pFileName)
        isoFile.Dispose()
    End Sub

End Class
End Namespace
