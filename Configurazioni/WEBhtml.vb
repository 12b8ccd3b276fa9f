' Downloads a web page as a string on a background thread and reports completion on the UI thread.
' The constructor stores the URL, creates the worker thread, starts a 50 ms Windows Forms timer
' and then starts the worker. WEB_POST fills Html, Time and, on failure, Err. Tick polls the
' thread and, once it has ended, stops the timer and raises the shared WebHtml_Done event. Because
' the event is Shared, every instance raises the same event, so handlers tell downloads apart by
' the sender argument.
Option Explicit On
Imports System.Net
Imports System.Threading
Public Class WEBhtml
#Region "Enable"
    ''' <summary>
    ''' Shared event: one handler receives the completion of every WEBhtml instance.
    ''' </summary>
    Public Shared Event WebHtml_Done(ByRef sender As WEBhtml)
    ''' <summary>
    ''' Raise html Done event.
    ''' </summary>
    ''' <param name="wh">Webhtml</param>
    ''' <remarks></remarks>
    Friend Shared Sub RaiseDone(ByRef wh As WEBhtml)
        RaiseEvent WebHtml_Done(wh)
    End Sub

#Region "Init"
    Private thrd As Threading.Thread
    Private Sub initialize()
        ' A 50 ms poll means the done event can follow the end of the download by up to about 50
        ' ms.
        tmr.Interval = 50
        AddHandler tmr.Tick, AddressOf Me.Tick
        tmr.Enabled = True
        tmr.Start()
    End Sub
#End Region
#Region "New"
    ''' <summary>
    ''' Initialize a new html.
    ''' </summary>
    Public Sub New(ByVal Url As String)
        Me.Url = Url
        ' thrd must be assigned before initialize starts the timer, because Tick reads
        ' thrd.IsAlive.
        thrd = New Threading.Thread(AddressOf WEB_POST)
        initialize()
        thrd.Start()
    End Sub
#End Region
#End Region

#Region "Tick"
    Private Sub Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not thrd.IsAlive Then
            tmr.Enabled = False
            RaiseDone(Me)
        End If
    End Sub
#End Region

#Region "WEB_POST"
    Private Sub WEB_POST()
        Dim StartTime As Integer = My.Computer.Clock.TickCount
        Try
            Using cl As New WebClient
                Dim s As String = cl.DownloadString(Url)
                Html = s
            End Using
            ' Elapsed milliseconds from My.Computer.Clock.TickCount, measured around the download
            ' only.
            Time = My.Computer.Clock.TickCount - StartTime
        Catch ex As Exception
            ' Err stays Nothing after a successful download, so a Nothing Exception property means
            ' success.
            Err = ex
            ' TimeTook is also set here when the download fails.
            Time = My.Computer.Clock.TickCount - StartTime
            Html = ""
        End Try
    End Sub
#End Region

#Region "Get"

    Private Err As Exception
    ''' <summary>
    ''' Get Exception.
    ''' </summary>
    Public ReadOnly Property Exception As Exception
        Get
            Return Err
        End Get
    End Property
    '
    Private BytesUsed As ULong = 0
    ''' <summary>
    ''' (NOT AVAIABLE) Get bytes Used for download.
    ''' </summary>
    Public ReadOnly Property Bytes As ULong
        Get
            Return BytesUsed
        End Get
    End Property
    '
    Private Time As UInteger = 0
    ''' <summary>
    ''' Get time the download took.
    ''' </summary>
    Public ReadOnly Property TimeTook As UInteger
        Get
            Return Time
        End Get
    End Property
    '
    Private Html As String = ""

    Private Url As String
    ''' <summary>
    ''' Get Html.
    ''' </summary>
    Public ReadOnly Property GetHtml As String
        Get
            Return Html
        End Get
    End Property
    ''' <summary>
    ''' A Windows Forms timer ticks on the thread that created the object, so the done event is
    ''' raised there and needs a running message loop.
    ''' </summary>
    Private tmr As New System.Windows.Forms.Timer


    ''' <summary>
    ''' Polling alternative to the event: true once WEB_POST has returned, whether it succeeded or
    ''' failed.
    ''' </summary>
    Public ReadOnly Property IsReady As Boolean
        Get
            Return Not (thrd.IsAlive)
        End Get
    End Property
#End Region
End Class
