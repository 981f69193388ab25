' Stand-in for the Rebex.Net SFTP library, a paid library that can't be had here. It holds only
' the members that the T2obackup and T2oupload forms call, and each hands its work on to the NuGet
' package SSH.NET (Renci.SshNet).
Public Class Sftp

    Private Client As SftpClient
    Private Host As String
    Private Port As Integer

    ''' <summary>Encoding of remote names and paths.</summary>
    Public Property Encoding As System.Text.Encoding = System.Text.Encoding.UTF8
    ''' <summary>Connection and operation timeout in milliseconds.</summary>
    Public Property Timeout As Integer = 60000

    ''' <summary>Raised on the calling thread after each block of GetFile and PutFile.</summary>
    Public Event TransferProgress(ByVal sender As Object, ByVal e As SftpTransferProgressEventArgs)

    ''' <summary>SSH.NET takes the credentials with the connection, so the handshake runs in Login.</summary>
    Public Sub Connect(ByVal serverName As String, ByVal serverPort As Integer)
        ' Rebex's Connect opens the connection to the server itself, but this stub only stores the
        ' address, so an unreachable host fails here only in Login.
        Host = serverName
        Port = serverPort
    End Sub

    Public Sub Login(ByVal userName As String, ByVal password As String)
        Dim info As New ConnectionInfo(Host, Port, userName, New PasswordAuthenticationMethod(userName, password))
        info.Encoding = Encoding
        info.Timeout = TimeSpan.FromMilliseconds(Timeout)
        Client = New SftpClient(info)
        Client.OperationTimeout = info.Timeout
        Run(Sub() Client.Connect())
    End Sub

    Public Sub Disconnect()
        If Client IsNot Nothing Then
            Client.Disconnect()
        End If
    End Sub

    Public Function FileExists(ByVal path As String) As Boolean
        Dim attributes As SftpFileAttributes = Stat(path)
        Return attributes IsNot Nothing AndAlso attributes.IsRegularFile
    End Function

    Public Function DirectoryExists(ByVal path As String) As Boolean
        Dim attributes As SftpFileAttributes = Stat(path)
        Return attributes IsNot Nothing AndAlso attributes.IsDirectory
    End Function

    Public Sub CreateDirectory(ByVal path As String)
        Run(Sub() Client.CreateDirectory(path))
    End Sub

    Public Sub RemoveDirectory(ByVal path As String)
        Run(Sub() Client.DeleteDirectory(path))
    End Sub

    Public Sub DeleteFile(ByVal path As String)
        Run(Sub() Client.DeleteFile(path))
    End Sub

    Public Sub Rename(ByVal oldPath As String, ByVal newPath As String)
        Run(Sub() Client.RenameFile(oldPath, newPath))
    End Sub

    Public Sub SetFileDateTime(ByVal path As String, ByVal time As DateTime)
        Run(Sub() Client.SetLastWriteTime(path, time))
    End Sub

    Public Function GetList(ByVal path As String) As SftpItemCollection
        Return Run(Function() New SftpItemCollection(path, Client.ListDirectory(path)))
    End Function

    ''' <summary>
    ''' Rebex's GetFile returns the number of bytes transferred, but this stub's is a Sub and
    ''' returns nothing.
    ''' </summary>
    Public Sub GetFile(ByVal remotePath As String, ByVal localPath As String)
        Run(Sub()
                Using source As Stream = Client.OpenRead(remotePath), target As Stream = File.Create(localPath)
                    Copy(source, target, localPath, remotePath)
                End Using
            End Sub)
    End Sub

    ''' <summary>
    ''' Rebex's PutFile also returns the number of bytes transferred, but here it returns nothing.
    ''' </summary>
    Public Sub PutFile(ByVal localPath As String, ByVal remotePath As String)
        Run(Sub()
                Using source As Stream = File.OpenRead(localPath), target As Stream = Client.Create(remotePath)
                    Copy(source, target, localPath, remotePath)
                End Using
            End Sub)
    End Sub

    Private Sub Copy(ByVal source As Stream, ByVal target As Stream, ByVal localPath As String, ByVal remotePath As String)
        Dim buffer(32767) As Byte
        Dim total As Long = source.Length
        Dim transferred As Long = 0
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Dim count As Integer = source.Read(buffer, 0, buffer.Length)
        While count > 0
            target.Write(buffer, 0, count)
            transferred += count
            RaiseEvent TransferProgress(Me, New SftpTransferProgressEventArgs(localPath, remotePath, total, transferred,
                CLng(transferred / Math.Max(clock.Elapsed.TotalSeconds, 0.001))))
            count = source.Read(buffer, 0, buffer.Length)
        End While
    End Sub

    Private Function Stat(ByVal path As String) As SftpFileAttributes
        Return Run(Function()
                       Try
                           Return Client.GetAttributes(path)
                       Catch ex As SftpPathNotFoundException
                           Return Nothing
                       End Try
                   End Function)
    End Function

    ''' <summary>Runs an SSH.NET call, turning its failures and a closed connection into SftpException.</summary>
    Private Sub Run(ByVal work As Action)
        Try
            work()
        Catch ex As SshException
            Throw New SftpException(ex.Message, ex)
        Catch ex As ObjectDisposedException
            Throw New SftpException(ex.Message, ex)
        End Try
    End Sub

    Private Function Run(Of T)(ByVal work As Func(Of T)) As T
        Dim result As T
        Run(Sub() result = work())
        Return result
    End Function

End Class

Public Class SftpItem
    Public ReadOnly Property Name As String
    Friend ReadOnly Property FullPath As String
    Public ReadOnly Property IsDirectory As Boolean
    Public ReadOnly Property IsFile As Boolean
    Public ReadOnly Property Size As Long
    ''' <summary>Local time.</summary>
    Public ReadOnly Property Modified As DateTime

    Friend Sub New(ByVal directory As String, ByVal file As ISftpFile)
        Name = file.Name
        FullPath = directory.TrimEnd("/"c) & "/" & file.Name
        IsDirectory = file.IsDirectory
        IsFile = file.IsRegularFile
        Size = file.Length
        Modified = file.LastWriteTime
    End Sub
End Class

Public Class SftpItemCollection
    Implements IEnumerable(Of SftpItem)

    Private ReadOnly Items As List(Of SftpItem)

    Friend Sub New(ByVal directory As String, ByVal files As IEnumerable(Of ISftpFile))
        Items = files.Where(Function(f) f.Name <> "." AndAlso f.Name <> "..").Select(Function(f) New SftpItem(directory, f)).ToList()
    End Sub

    ''' <summary>The names of the files called <paramref name="name"/>.</summary>
    Public Function GetFiles(ByVal name As String) As String()
        Return Items.Where(Function(i) i.IsFile AndAlso i.Name = name).Select(Function(i) i.Name).ToArray()
    End Function

    ''' <summary>The entry at a full remote path, or Nothing.</summary>
    Default Public ReadOnly Property Item(ByVal path As String) As SftpItem
        Get
            Return Items.FirstOrDefault(Function(i) i.FullPath = path)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of SftpItem) Implements IEnumerable(Of SftpItem).GetEnumerator
        Return Items.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Items.GetEnumerator()
    End Function
End Class

Public Class SftpTransferProgressEventArgs
    Inherits EventArgs

    Public ReadOnly Property LocalPath As String
    Public ReadOnly Property RemotePath As String
    Public ReadOnly Property BytesTotal As Long
    Public ReadOnly Property BytesTransferred As Long
    Public ReadOnly Property BytesPerSecond As Long

    Friend Sub New(ByVal localPath As String, ByVal remotePath As String, ByVal bytesTotal As Long, ByVal bytesTransferred As Long, ByVal bytesPerSecond As Long)
        Me.LocalPath = localPath
        Me.RemotePath = remotePath
        Me.BytesTotal = bytesTotal
        Me.BytesTransferred = bytesTransferred
        Me.BytesPerSecond = bytesPerSecond
    End Sub
End Class

Public Class SftpException
    Inherits Exception

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class
