Imports System.IO
Imports System.Net

''' <summary>
''' Client of a webcam that publishes its picture at a URI.
''' </summary>
Public Class cWebCam
    Public Event DownloadComplete(ByVal sender As Object, ByRef ms As MemoryStream)
    Public Event DownloadError(ByVal sender As Object, ByRef Ex As Exception)

    ''' <summary>
    ''' Downloads the picture at iUri (file: or http:) and raises DownloadComplete with its
    ''' bytes, or DownloadError with the failure.
    ''' </summary>
    Public Sub Scarica(ByVal iUri As String)
        Dim ms As MemoryStream
        Try
            Using client As New WebClient
                ms = New MemoryStream(client.DownloadData(iUri))
            End Using
        Catch ex As Exception
            RaiseEvent DownloadError(Me, ex)
            Return
        End Try
        RaiseEvent DownloadComplete(Me, ms)
    End Sub
End Class
