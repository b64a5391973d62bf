''' <summary>
''' Polls a server for text notifications addressed to the current Windows user and raises
''' OnNotification once per returned row. Setting MessagePointServer starts a repeating timer; each
''' Elapsed tick builds the request URL, calls modFunctions.GetJSON and reads the Title and Text
''' columns. RefreshRate changes the period, replacing the timer if one exists. Errors in the tick
''' and in RefreshRate are suppressed by On Error Resume Next.
''' </summary>
Public Class clsNotifications
    Private _MessagePointServer As String
    Private WithEvents _tmrRefresh As System.Timers.Timer

    Private _RefreshInterval As Int32 = 10

    ''' <summary>
    ''' The timer handler always passes 0 for Icon.
    ''' </summary>
    Public Delegate Sub OnNotificationEventHandler(ByVal Icon As Int32, ByVal Title As String, ByVal Text As String)
    Public Event OnNotification As OnNotificationEventHandler

    Public Property MessagePointServer() As String
        Get
            Return _MessagePointServer
        End Get
        Set(ByVal value As String)
            _MessagePointServer = value

            If value Is Nothing Then Exit Property

            ' The timer is created only once, at the stored RefreshRate (10 seconds unless set).
            ' Setting the server again reuses the existing timer.
            If _tmrRefresh Is Nothing Then
                _tmrRefresh = New System.Timers.Timer()
                With _tmrRefresh
                    ' Interval is in milliseconds, so the default of 10 becomes 10000.
                    .Interval = _RefreshInterval * 1000
                    .AutoReset = True
                    .Enabled = True
                    .Start()
                End With
            End If

        End Set
    End Property

    Public WriteOnly Property RefreshRate As Int32
        Set(value As Int32)
            On Error Resume Next
            _RefreshInterval = value
            If _tmrRefresh Is Nothing Then
                Exit Property
            End If

            ' Setting the same rate again, for example 10 when the interval is 10000, leaves the
            ' running timer untouched.
            If _tmrRefresh.Interval <> _RefreshInterval * 1000 Then
                ' Reassigning the WithEvents field moves the Elapsed handler to the new timer. The old
                ' one is disposed, so it stops.
                _tmrRefresh.Dispose()
                _tmrRefresh = New Timers.Timer
                With _tmrRefresh
                    .Interval = _RefreshInterval * 1000
                    .AutoReset = True
                    .Enabled = True
                    .Start()
                End With
            End If
        End Set
    End Property
    Private Sub _tmrRefresh_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles _tmrRefresh.Elapsed
        On Error Resume Next
        ' The server string is joined directly to the path, so it needs a trailing slash for the
        ' URL to form.
        Dim table = modFunctions.GetJSON(_MessagePointServer & "api/ClientAppApi/GetTextNotification?username=" & Environment.UserName)
        If table Is Nothing Then
            Exit Sub
        End If

        If table.Rows.Count > 0 Then
            If table.Columns.Count = 2 Then
                ' A two-column status/date table is a status reply rather than notifications, so
                ' no events are raised for it.
                If table.Columns(0).ColumnName.ToLower = "status" And table.Columns(1).ColumnName.ToLower = "date" Then
                    'AppSync / MessagePoint is not running
                    Exit Sub
                End If
            End If

            ' Handlers run on a thread-pool thread, since the timer has no SynchronizingObject
            ' set.
            For Each row As System.Data.DataRow In table.Rows
                ' If a row lacks Title or Text, the conversion fails and Resume Next skips raising
                ' the event for that row.
                RaiseEvent OnNotification(0, CType(row.Item("Title"), String), CType(row.Item("Text"), String))
            Next
        End If
        table.Dispose()
    End Sub

End Class
