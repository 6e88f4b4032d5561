Imports System.IO

Imports System
Imports System.ServiceModel

''' <summary>
''' Request message whose single body member is the path of the file the caller wants to download.
''' </summary>
<MessageContract>
Public Class DownloadRequest
    <MessageBodyMember>
    Public FilePath As String

    Public Sub New()
    End Sub

    Public Sub New(rstrFilePath As String)
        FilePath = rstrFilePath
    End Sub

End Class

''' <summary>
''' Response message: the file's metadata travels in headers the receiver must understand, while the
''' file content is the single streamed body member.
''' </summary>
<MessageContract>
Public Class RemoteFile
    Implements IDisposable
    <MessageHeader(MustUnderstand:=True)>
    Public LastUpdatedTimeUTC As DateTime

    <MessageHeader(MustUnderstand:=True)>
    Public Attributes As FileAttributes

    <MessageHeader(MustUnderstand:=True)>
    Public Length As Long

    <MessageBodyMember(Order:=1)>
    Public FileByteStream As Stream

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies the length, attributes and UTC last-write time from the FileInfo, and keeps the given
    ''' stream, which Dispose later closes.
    ''' </summary>
    Public Sub New(rzFileInfo As FileInfo, rzFileStream As Stream)
        Length = rzFileInfo.Length
        Attributes = rzFileInfo.Attributes
        LastUpdatedTimeUTC = rzFileInfo.LastWriteTimeUtc
        FileByteStream = rzFileStream
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean

    ''' <summary>
    ''' The stream is closed only on explicit disposal, and disposedValue makes every call after the
    ''' first do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If FileByteStream IsNot Nothing Then
                    FileByteStream.Close()
                    FileByteStream = Nothing
                End If
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
