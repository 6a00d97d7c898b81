Partial Public Class EditNotification

    ''' <summary>
    ''' SupportsTransparentBackColor has to be set before BackColor is assigned Color.Transparent,
    ''' because WinForms rejects a transparent back color otherwise. The three style flags after
    ''' that double-buffer the painting so the Refresh every 50 ms does not flicker.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.BackColor = Color.Transparent

        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)

    End Sub

    Private Delegate Sub PaintDelegate()

    Public Count As Integer = 0
    Private Del As [Delegate]
    ''' <summary>
    ''' The worker thread hands this delegate to Invoke, so IncrementCount and its Refresh run on
    ''' the thread that owns the control.
    ''' </summary>
    Private Marshall As PaintDelegate = AddressOf IncrementCount
    Private BorderPen As New Pen(Color.Gray, 2)

    Public ReadOnly Property IsRunning() As Boolean
        Get
            Return _IsRunning
        End Get
    End Property
    Private _IsRunning As Boolean = False

    ''' <summary>
    ''' IsRunning becomes True before the loop is queued, and it stays True until that loop sees the
    ''' control disposed.
    ''' </summary>
    Public Sub Start()
        _IsRunning = True
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf OnPaintThread)
    End Sub

    ''' <summary>
    ''' This runs on a thread-pool thread. It ticks about every 50 ms, and Invoke blocks until
    ''' IncrementCount has run on the UI thread.
    ''' </summary>
    Private Sub OnPaintThread(ByVal Obj As Object)
        Do Until Me.IsDisposed
            Try
                Invoke(Marshall)
            Catch ex As Exception
                ' The control was disposed after the check above; the loop ends at the next one.
            End Try

            System.Threading.Thread.Sleep(50)
        Loop

        _IsRunning = False
    End Sub

    Public Sub IncrementCount()
        ' Count cycles from 1 to 28. At 28 it is reset to 0 and then incremented to 1.
        If Count > 27 Then Count = 0
        Count += 1

        Refresh()
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)

        Try
            Dim lgb As New Drawing2D.LinearGradientBrush(Me.ClientRectangle, Color.White, Color.LightSteelBlue, Drawing2D.LinearGradientMode.Vertical)
            pevent.Graphics.FillRectangle(lgb, Me.ClientRectangle)
            lgb.Dispose()
            pevent.Graphics.DrawRectangle(BorderPen, Me.ClientRectangle)

            Dim txt As String = "editing image...right click screen for options"
            pevent.Graphics.DrawString(txt, Me.Font, Brushes.Black, 5, 10)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Dots are drawn 15 px apart for i from start to Count+1, and the one at start+3 is fully
    ''' opaque. With Count=10, start is 5 and i runs 5..11; the dot for i=8 gets alpha 255 and those
    ''' for 5 and 11 get 105. The alpha never drops below 105, since o is at most 3.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)

        Dim start As Integer = Math.Max(1, Count - 5)

        For i As Integer = start To Count + 1
            Try
                Dim x As Integer = i * 15
                Dim r As New Rectangle(x, 4, 8, 8)

                Dim gp As New Drawing2D.GraphicsPath

                gp.AddEllipse(r)

                Dim d, o As Integer
                d = start + 3
                o = Math.Abs(d - i)

                Dim a As Integer = 255 - (o * 50)

                Dim cc As New Drawing2D.PathGradientBrush(gp)
                cc.CenterColor = Color.FromArgb(a, 255, 255, 255)
                cc.SurroundColors = New Color() {Color.FromArgb(a, 98, 165, 53)}

                pevent.Graphics.FillPath(cc, gp)

                Dim p As New Pen(Color.FromArgb(a, 150, 150, 150), 1)
                pevent.Graphics.DrawPath(p, gp)
                p.Dispose()
                cc.Dispose()
                gp.Dispose()
            Catch ex As Exception
            End Try
        Next
    End Sub

    Private Sub EditNotification_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Start()
    End Sub
End Class
