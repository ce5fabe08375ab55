''' <summary>
''' A progress bar that holds a value clamped to [0, Maximum], paints the filled share of its width
''' itself, and can centre a percentage label over it. Maximum and ShowPercent send their changes
''' through Value, so clamping, label text and repaints are handled in one place.
''' </summary>
Public Class ProgressBar

    ''' <summary>
    ''' The fill width in pixels at the last repaint request, so Value calls Invalidate only when
    ''' the drawn width changes.
    ''' </summary>
    Protected iLastWidth As Integer = 0
    Protected dCurrent As Double = 0
    ''' <summary>
    ''' The Maximum setter never stores zero or less, which keeps the divisions in Value and OnPaint
    ''' finite.
    ''' </summary>
    Protected dMax As Double = 100
    Protected bShowPercent As Boolean = True

    Public Property Value() As Double
        Get
            Return dCurrent
        End Get
        Set(ByVal value As Double)
            ' The loader sets the value from its own thread; the label is changed on the window's.
            If Me.InvokeRequired Then Me.Invoke(Sub() Me.Value = value) : Return
            If value < 0 Then
                value = 0
            ElseIf value > dMax Then
                value = dMax
            End If
            dCurrent = value
            If bShowPercent Then
                ' CInt rounds to a whole percent, so a value of 1 with a maximum of 3 shows 33%.
                Me.Label1.Text = CInt(dCurrent / dMax * 100).ToString() & "%"
                SetLabelLocation()
            End If
            Dim iCalc = CInt(dCurrent / dMax * Me.Width)
            ' With a width of 200 and a maximum of 1000, the fill grows one pixel per 5 units, so
            ' smaller steps skip the repaint. Reaching the maximum always repaints, so the bar
            ' ends full.
            If iCalc <> iLastWidth Or dCurrent = dMax Then
                iLastWidth = iCalc
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property Maximum() As Double
        Get
            Return dMax
        End Get
        Set(ByVal value As Double)
            ' The loader sets the maximum from its own thread; the bar is repainted on the window's.
            If Me.InvokeRequired Then Me.Invoke(Sub() Me.Maximum = value) : Return
            If value <= 0 Then value = 1
            dMax = value
            ' The value is clamped to the new maximum and its label updated.
            Me.Value = dCurrent
            Me.Invalidate()
        End Set
    End Property

    Public Property ShowPercent() As Boolean
        Get
            Return bShowPercent
        End Get
        Set(ByVal value As Boolean)
            bShowPercent = value
            Me.Label1.Visible = bShowPercent
            ' The label shows the current value again, not the one it had when it was hidden.
            Me.Value = dCurrent
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        Me.Label1.ForeColor = Color.Black
        ' ForeColor is the fill colour that OnPaint uses, separate from the label's black text.
        Me.ForeColor = Color.DeepSkyBlue
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim brushForeColor As Brush = New SolidBrush(Me.ForeColor)
        Dim iCalc = CInt(dCurrent / dMax * Me.Width)
        ' The gradient runs across the whole control from half-transparent to clear white, but it
        ' is drawn only over the filled width as a highlight.
        Dim lgBrush As New System.Drawing.Drawing2D.LinearGradientBrush(New Rectangle(0, 0, Me.Width, Me.Height), Color.FromArgb(150, Color.White), Color.FromArgb(0, Color.White), System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
        e.Graphics.FillRectangle(brushForeColor, 0, 0, iCalc, Me.Height)
        e.Graphics.FillRectangle(lgBrush, 0, 0, iCalc, Me.Height)
        brushForeColor.Dispose()
        lgBrush.Dispose()
    End Sub

    Private Sub ProgressBar_SizeChanged(sender As Object, e As System.EventArgs) Handles Me.SizeChanged
        SetLabelLocation()
    End Sub

    ''' <summary>
    ''' Centres Label1 in the control, and shifts it up and left by 1 pixel for FixedSingle and 2
    ''' for Fixed3D.
    ''' </summary>
    Public Sub SetLabelLocation()
        Select Case Me.BorderStyle
            Case Windows.Forms.BorderStyle.None
                Me.Label1.Location = New Drawing.Point((Me.Width / 2) - (Me.Label1.Width / 2), (Me.Height / 2) - (Me.Label1.Height / 2))
            Case Windows.Forms.BorderStyle.FixedSingle
                Me.Label1.Location = New Drawing.Point((Me.Width / 2) - (Me.Label1.Width / 2) - 1, (Me.Height / 2) - (Me.Label1.Height / 2) - 1)
            Case Windows.Forms.BorderStyle.Fixed3D
                Me.Label1.Location = New Drawing.Point((Me.Width / 2) - (Me.Label1.Width / 2) - 2, (Me.Height / 2) - (Me.Label1.Height / 2) - 2)
            Case Else
                Me.Label1.Location = New Drawing.Point((Me.Width / 2) - (Me.Label1.Width / 2), (Me.Height / 2) - (Me.Label1.Height / 2))
        End Select
    End Sub
End Class
