' Draws a busy indicator: a short run of green-and-white balls that slides to the right and wraps,
' with optional centred text underneath. StartWorking queues a thread-pool loop that every 50 ms
' marshals IncrementCount onto the UI thread through Invoke. IncrementCount advances Count and
' repaints, and OnPaint draws the balls around Count. Count, _IsRunning and LoopNumber are shared
' by the caller, the pool thread and the UI thread. StopWorking only clears the flag, so the loop
' ends at its next check.
Imports System.Threading
Imports System.Drawing.Drawing2D
Public Class SystemWorking

    Public Count As Integer = 0
    Public BallWidth As Integer = 8
    Private Del As [Delegate]

    Private Delegate Sub PaintDelegate()
    Private Marshall As New PaintDelegate(AddressOf IncrementCount)
    Private BorderPen As New System.Drawing.Pen(Color.Gray, 2)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' A transparent BackColor is accepted only because SupportsTransparentBackColor is set
        ' just before.
        Me.BackColor = Color.Transparent
        ' Double buffering, together with user painting done only in WM_PAINT, keeps the repaints
        ' every 50 ms from flickering.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    End Sub
    Private _IsRunning As Boolean = False
    ReadOnly Property IsRunning() As Boolean
        Get
            Return _IsRunning
        End Get
    End Property
    Private _Description As String = ""
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            SyncLock Me
                _Description = Value
                ' Refresh makes a new Description show at once, even when no loop is running.
                Refresh()
            End SyncLock

        End Set
    End Property

    ' Numbers each loop that StartWorking queues; a loop whose number is no longer current ends.
    Private LoopNumber As Integer = 0
    Public Sub StartWorking()
        ' A second call while running is ignored, so only one loop advances Count at a time.
        If _IsRunning = True Then Return
        Count = 0
        _IsRunning = True
        LoopNumber += 1
        ThreadPool.QueueUserWorkItem(AddressOf OnPaintThread, LoopNumber)
    End Sub
    Public Sub StopWorking()
        _IsRunning = False
    End Sub
    Private Sub OnPaintThread(ByVal Obj As Object)
        ' The loop stops when the control is disposed, when StopWorking clears the flag, or when a
        ' later StartWorking has bumped LoopNumber. A failing Invoke, such as one made before the
        ' window handle exists, is retried after one second.
        While Not Me.IsDisposed And _IsRunning = True And Obj = LoopNumber
            Try
                Me.Invoke(Marshall)
                Thread.Sleep(50)
            Catch ex As System.Exception
                Thread.Sleep(1000)
            End Try
        End While
        ' Clearing the flag when the loop ends lets StartWorking queue a new loop. A loop replaced
        ' by a newer one leaves the flag to it.
        If Obj = LoopNumber Then _IsRunning = False
    End Sub
    Public Sub IncrementCount()
        ' Count wraps once it passes Width/BallWidth: with Width 100 and BallWidth 8 the limit is
        ' 12.5, so Count runs from 1 to 13 and then restarts at 1.
        If Count > (Me.Width) / BallWidth Then Count = 0
        Count += 1
        Refresh()
    End Sub
    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)

        ' Draws up to seven balls, from Max to Count+1, fading with distance from Max+3. With
        ' Count 10, balls 5 to 11 get alpha 105, 155, 205, 255, 205, 155, 105; the distance d
        ' never exceeds 3, so alpha stays at 105 or above.
        Dim Max = Math.Max(1, Count - 5)
        For I As Integer = Max To Count + 1
            Try
                ' Balls sit 2*BallWidth apart starting at x = 2*BallWidth, so 8-pixel balls are
                ' placed every 16 pixels from x 16, 4 pixels from the top.
                Dim R As New Rectangle(I * (BallWidth * 2), 4, BallWidth, BallWidth)
                Dim PA As New GraphicsPath
                PA.AddEllipse(R)
                Dim m As Integer = Max + 3
                Dim d As Integer = Math.Abs(m - I)
                Dim Alpha As Integer = 255 - (d * 50)
                Dim PB As New PathGradientBrush(PA)
                PB.CenterColor = Color.FromArgb(Alpha, 255, 255, 255)
                PB.SurroundColors = New Color() {Color.FromArgb(Alpha, 98, 165, 53)}
                pevent.Graphics.FillPath(PB, PA)
                Dim BorderPen As New System.Drawing.Pen(Color.FromArgb(Alpha, 150, 150, 150), 1)
                pevent.Graphics.DrawPath(BorderPen, PA)

                BorderPen.Dispose()

                PB.Dispose()
                PA.Dispose()
            Catch ex As System.Exception

            End Try
        Next
        If Description <> "" Then

            Dim F As New Font("Arial", 8.5, FontStyle.Regular, GraphicsUnit.Point)
            Dim B As New SolidBrush(Color.DarkBlue)
            Dim SF As New StringFormat
            SF.Alignment = StringAlignment.Center
            ' The text band starts just under the balls at y = 2*BallWidth, with 5-pixel margins
            ' on each side and a height of 20.
            pevent.Graphics.DrawString(Description, F, B, New RectangleF(5, BallWidth * 2, Me.Width - 10, 20), SF)
            SF.Dispose()
            F.Dispose()
            B.Dispose()
        End If


    End Sub

End Class
