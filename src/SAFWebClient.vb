' Extends WebClient so a caller can start a download and then poll properties instead of handling
' completion events. The overloaded start methods reset that state, and the completion handlers
' fill it in. DownloadCompleted turns True only after the other properties are set.
Imports System.ComponentModel
Imports System.Net
Public Class SAFWebClient
    Inherits WebClient

    ''' <summary>
    ''' Holds text only after a string download that ended without error or cancellation; otherwise
    ''' it stays empty.
    ''' </summary>
    Public Property DownloadStringResult As String
    Public Property LastError As String
    Public Property Cancelled As Boolean
    Public Property DownloadCompleted As Boolean

    Private Sub SAFWebClient_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles Me.DownloadFileCompleted
        Me.Cancelled = e.Cancelled
        If e.Error IsNot Nothing Then
            Me.LastError = e.Error.Message
        End If
        ' Set last, so a caller polling it finds the outcome already in place.
        Me.DownloadCompleted = True
    End Sub

    Private Sub SAFWebClient_DownloadStringCompleted(sender As Object, e As DownloadStringCompletedEventArgs) Handles Me.DownloadStringCompleted
        Me.Cancelled = e.Cancelled
        If e.Error IsNot Nothing Then
            Me.LastError = e.Error.Message
        ElseIf Not e.Cancelled Then
            ' e.Result throws after a failed or cancelled download.
            Me.DownloadStringResult = e.Result
        End If
        Me.DownloadCompleted = True
    End Sub

    ''' <summary>
    ''' Clears the previous outcome before starting, so a poller never sees a stale
    ''' DownloadCompleted or result from an earlier download.
    ''' </summary>
    Public Overloads Sub DownloadStringAsync(address As Uri)
        Me.DownloadCompleted = False
        Me.LastError = ""
        Me.Cancelled = False
        Me.DownloadStringResult = ""
        MyBase.DownloadStringAsync(address)
    End Sub

    Public Overloads Sub DownloadFileAsync(address As Uri, filename As String)
        Me.DownloadCompleted = False
        Me.LastError = ""
        Me.Cancelled = False
        Me.DownloadStringResult = ""
        MyBase.DownloadFileAsync(address, filename)
    End Sub
End Class
