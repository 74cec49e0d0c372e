' Writes a list of files into one ZIP archive, raising start, per-file progress and completion
' events. When ProgressBarVisible is set, a frmProgress window is created that handles those
' events and whose cancel button calls Cancel. The flag is checked after each file, and a
' cancelled or failed run deletes the archive and returns False. Entry names are the file paths
' with relativePath cut off the front.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Checksums
Imports ICSharpCode.SharpZipLib.Zip

Public Class ZipBackup
    Public ProgressBarVisible As Boolean = False
    Public ProgressBarOwner As Form = Nothing
    ''' <summary>
    ''' Set only by Cancel and never reset, so once an instance is cancelled, every later run on it
    ''' stops after its first file.
    ''' </summary>
    Private mCancelRequested As Boolean = False

    Public ReadOnly Property CancelRequested() As Boolean
        Get
            Return mCancelRequested
        End Get
    End Property
    Public Sub Cancel()
        mCancelRequested = True
    End Sub

    Function CreateZipFile(ByVal ZipFileName As String, ByVal SourceFile As String) As Boolean
        ' The single-file overload passes an empty relativePath, so the entry keeps the file's
        ' full path.
        Return CreateZipFile(ZipFileName, New String() {SourceFile}, "")
    End Function
    Public Function CreateZipFile(ByVal ZipFileName As String, ByVal SourceFiles As String(), ByVal relativePath As String) As Boolean
        ' With a trailing separator, cutting prefixLen characters turns "C:\Sol\Proj\a.vb" under
        ' "C:\Sol" into the entry name "Proj\a.vb". An empty path cuts nothing, so each file keeps
        ' its full path.
        If relativePath <> "" AndAlso Not relativePath.EndsWith(Path.DirectorySeparatorChar) Then relativePath = relativePath & Path.DirectorySeparatorChar
        Dim bytesRead, bytesTotal As Long
        bytesRead = 0
        bytesTotal = 0
        Dim zFile As ZipOutputStream = New ZipOutputStream(File.Create(ZipFileName))
        Dim fStream As FileStream = Nothing
        Try
            RaiseEvent CompressionStarted(Me, EventArgs.Empty)
            Dim f As FileInfo, fname As String
            ' Sizes are totalled up front so progress can be reported against all bytes; a missing
            ' file throws here, before any data is written.
            For Each fname In SourceFiles
                f = New FileInfo(fname)
                bytesTotal = bytesTotal + f.Length
            Next
            If ProgressBarVisible = True Then
                ' The form is not kept in a variable; it shows itself in its constructor and lives
                ' on through its event handlers until CompressionCompleted closes it.
                Dim P As New frmProgress(Me)
            End If
            Dim crc As New Crc32()
            ' Deflate level 7 on SharpZipLib's 0 to 9 scale.
            zFile.SetLevel(7)

            Dim prefixLen As Integer = relativePath.Length
            For Each fname In SourceFiles
                Dim zEntry As ZipEntry
                ' Paths no longer than the prefix are kept whole rather than cut to an empty name.
                If fname.Length > prefixLen Then
                    zEntry = New ZipEntry(fname.Substring(prefixLen))
                Else
                    zEntry = New ZipEntry(fname)
                End If

                fStream = File.OpenRead(fname)

                ' A 200000-byte buffer, allocated afresh for each file.
                Dim buffer(199999) As Byte
                Dim byteCount As Integer

                crc.Reset()
                zFile.PutNextEntry(zEntry)
                ' Reads until the position reaches the length, so an empty file gives an entry
                ' with no data.
                Do While (fStream.Position < fStream.Length)
                    byteCount = fStream.Read(buffer, 0, buffer.Length)
                    zFile.Write(buffer, 0, byteCount)
                    crc.Update(buffer, 0, byteCount)
                    bytesRead = bytesRead + byteCount
                Loop
                RaiseEvent CompressionProgress(Me, New CompressionProgressEventArgs(bytesRead, bytesTotal, fname))
                ' DoEvents lets the progress window repaint and its cancel click run between
                ' files.
                System.Windows.Forms.Application.DoEvents()

                ' CRC, date and size are set after the data is written; the entry date is the
                ' file's creation time, not its last write time.
                zEntry.Crc = crc.Value
                zEntry.DateTime = File.GetCreationTime(fname)
                zEntry.Size = fStream.Length
                fStream.Close()
                ' Cancellation is checked only between files, so the current file always finishes
                ' first.
                If mCancelRequested Then Exit For
            Next

            zFile.Finish()
            zFile.Close()
            RaiseEvent CompressionCompleted(Me, EventArgs.Empty)
            ' A cancelled archive is deleted, and a failure to delete is ignored.
            If mCancelRequested Then
                Try
                    File.Delete(ZipFileName)
                Catch
                End Try
                Return False
            Else
                Return True
            End If
        Catch exception As Exception
            ' Any failure closes the progress window and both files, shows the error, removes the
            ' partial archive and returns False.
            RaiseEvent CompressionCompleted(Me, EventArgs.Empty)
            If fStream IsNot Nothing Then fStream.Close()
            Errors.ErrorMessage(exception)
            Try
                zFile.Close()
                File.Delete(ZipFileName)
            Catch
            End Try
            Return False
        End Try
    End Function

    Public Event CompressionStarted(ByVal sender As Object, ByVal e As EventArgs)
    Public Event CompressionCompleted(ByVal sender As Object, ByVal e As EventArgs)
    Public Event CompressionProgress(ByVal sender As Object, ByVal e As CompressionProgressEventArgs)

    Public Class CompressionProgressEventArgs
        Inherits EventArgs

        Public ReadOnly BytesRead As Long
        Public ReadOnly TotalBytes As Long
        Public ReadOnly Filename As String

        Public Sub New(ByVal BytesRead As Long, ByVal TotalBytes As Long, ByVal Filename As String)
            Me.BytesRead = BytesRead
            Me.TotalBytes = TotalBytes
            Me.Filename = Filename
        End Sub

    End Class
End Class
