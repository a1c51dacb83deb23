' Extracts a zip archive into a folder, or packs a folder into a zip archive, through
' SharpZipLib's FastZip. Each call returns True whenever it returns at all: an empty path skips
' the work, and library errors are rethrown to the caller.
Imports System
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

Public Class CLE__ZIP

    Public Function UnZip(ByVal stFileIn As String, ByVal strDirOut As String) As Boolean
        Try
            If stFileIn = "" Then Return True
            Dim za As New FastZip
            za.ExtractZip(stFileIn, strDirOut, "")
            Return True
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function Zip(ByVal strFileOut As String, ByVal strDirIn As String) As Boolean
        Try
            If strFileOut = "" Then Return True
            Dim za As New FastZip
            ' True makes FastZip recurse into the subfolders of strDirIn.
            za.CreateZip(strFileOut, strDirIn, True, "")
            Return True
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
