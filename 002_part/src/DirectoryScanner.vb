' Sums how many files a directory holds and their total byte size, either for its top level alone
' or, recursively, for its whole subtree.
Imports System.IO

Public NotInheritable Class DirectoryScanner

    Private Sub New()
    End Sub

    Public Shared Function CountDirectory(ByVal ipDir As DirectoryInfo, ByVal ipIsAbsoluteBranch As Boolean) As DirectoryStats
        Dim retVal As New DirectoryStats
        retVal.FilesNum = 0
        retVal.TotalFileSize = 0
        ' ディレクトリが存在する場合
        If ipDir.Exists Then
            ' 表示対象のファイル数を数え上げる
            retVal.FilesNum += ipDir.GetFiles.Length
            For Each readFile As FileInfo In ipDir.GetFiles
                ' ファイルサイズを積算する
                retVal.TotalFileSize += readFile.Length
            Next
            ' 絶対階層指定が真の場合
            If ipIsAbsoluteBranch Then
                ' Children are visited with the flag forced True, so every level below is
                ' included; a directory absent at call time leaves both totals at zero.
                For Each readDir As DirectoryInfo In ipDir.GetDirectories
                    ' 再帰処理を行い、ディレクトリ内すべてのファイル数、ファイルサイズを計算する
                    Dim ret As DirectoryStats = CountDirectory(readDir, True)
                    retVal.FilesNum += ret.FilesNum
                    retVal.TotalFileSize += ret.TotalFileSize
                Next
            End If

        End If
        Return retVal
    End Function

End Class
