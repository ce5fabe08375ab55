''' <summary>
''' Displays a message dialog that takes its scale settings from the PluginForm given to the
''' constructor, enlarges itself once on load when the multiplier exceeds 1, centres on the current
''' screen and focuses the close button when shown.
''' </summary>
Friend Class MsgWindow

    Private pForm As PluginForm
    Friend ResizeMultiplier As Double = 1
    Friend UltraLarge As Boolean = False
    ''' <summary>
    ''' Set after the first Load so a later Load cannot scale sizes and fonts a second time.
    ''' </summary>
    Private Resized As Boolean = False

    Public Sub New(ByVal pf As PluginForm)
        pForm = pf
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub MsgWindow_Load(sender As Object, e As EventArgs) Handles Me.Load

        UltraLarge = pForm.UltraLarge
        ResizeMultiplier = pForm.ResizeMultiplier

        If Not Resized Then
            If ResizeMultiplier > 1 Then
                ResizeForm(Me, ResizeMultiplier)
            End If
            Resized = True
        End If

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub MsgWindow_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.btnClose.Focus()
    End Sub

    Friend Sub ResizeForm(ByRef myform As Form, ByVal multi As Double)
        Dim screen As Rectangle
        Dim formlocation As Point
        ' The client area is scaled, so 300x200 with multi 1.5 becomes 450x300.
        myform.ClientSize = New Size(myform.ClientSize.Width * multi, myform.ClientSize.Height * multi)
        screen = pForm.GetCurrentScreenBounds()
        formlocation = New Point()
        ' Uses the already-resized outer width, so with screen X 0 and width 1920 a 450-wide form
        ' gets X = 960 - 225 = 735.
        formlocation.X = CInt(screen.X + screen.Width / 2 - myform.Width / 2)
        formlocation.Y = CInt(screen.Y + screen.Height / 2 - myform.Height / 2)
        myform.Location = formlocation

        ' Fonts are rebuilt with a larger size because Font objects are immutable.
        TextBox1.Font = New System.Drawing.Font(TextBox1.Font.Name, TextBox1.Font.Size * multi, TextBox1.Font.Style, TextBox1.Font.Unit)

        btnClose.Size = New System.Drawing.Size(btnClose.Size.Width * multi, btnClose.Size.Height * multi)
        btnClose.Font = New System.Drawing.Font(btnClose.Font.Name, btnClose.Font.Size * multi, btnClose.Font.Style, btnClose.Font.Unit)

    End Sub

End Class
