''' <summary>
''' Draws a ProgressBar.
''' </summary>
''' <remarks>I know there are many tutorials on the web about this, but I like mine ;)</remarks>
Public Class ProgressBar

    ''' <summary>
    ''' Width in pixels of the fill last requested, so the Value setter repaints only when the
    ''' visible fill actually changes. It starts at 0 to match an empty bar.
    ''' </summary>
    Protected iLastWidth As Integer = 0

    Protected dCurrent As Double = 0
    Protected dMax As Double = 100

    ''' <summary>
    ''' Initialises the ProgressBar class.
    ''' </summary>
    Public Sub New()

        'Initializes the ProgressBar control.
        Me.InitializeComponent()

        Me.Label1.ForeColor = Color.Black 'Set the text color to Black.

        Me.ForeColor = Color.DeepSkyBlue 'Set the ForeColor to DeepSkyBlue.

    End Sub

    ''' <summary>
    ''' Gets or Sets the value that the ProgressBar displays.
    ''' </summary>
    ''' <value>Double</value>
    ''' <returns>Double</returns>
    ''' <remarks>The value that the ProgressBar displays.</remarks>
    Public Property Value() As Double
        Get

            Return dCurrent 'Return the current value.

        End Get
        Set(ByVal dValue As Double)

            ' Clamping keeps dCurrent within 0..dMax, so the fill is never wider than the control
            ' and the label stays within 0% to 100%.
            If dValue < 0 Then 'If smaller than zero.

                dValue = 0 'Set the value to zero.

            ElseIf dValue > dMax Then 'If above the maximum value.

                dValue = dMax 'Set the value to the maximum value.

            End If

            dCurrent = dValue 'Set the new value.

            'Display the current value as percentage.
            Me.Label1.Text = CInt((dCurrent / dMax) * 100).ToString & "%"

            ' Label1 is AutoSize, so its width changes with the text (for example "5%" against
            ' "100%"). It is recentred after every text change.
            Me.Label1.Location = New Point(CInt(Me.Width / 2 - Me.Label1.Width / 2), CInt(Me.Height / 2 - Me.Label1.Height / 2)) 'Set the Location to the middle of the control.

            ' For example, a value of 25 with a maximum of 100 and a width of 195 gives
            ' CInt(48.75) = 49 pixels. CInt rounds an exact .5 to the even number.
            Dim iWidth As Integer = CInt((dCurrent / dMax) * Me.Width) 'Get the current Width of the ProgressBar.

            ' Setting values that land on the same pixel width causes no repaint, which avoids
            ' flicker when the value is updated often.
            If Not iWidth = iLastWidth Then 'If the current width is different than the last one, redraw the ProgressBar.

                iLastWidth = iWidth

                'Redraws the ProgressBar.
                Me.Invalidate()

            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets a Maximum value for the ProgressBar.
    ''' </summary>
    ''' <value>Double</value>
    ''' <returns>Double</returns>
    ''' <remarks>The value has to be >0 to work.</remarks>
    Public Property Maximum() As Double
        Get

            Return dMax 'Return the maximum value.

        End Get
        Set(ByVal dValue As Double)

            ' Forcing a positive maximum keeps the divisions by dMax in Value and OnPaint away
            ' from zero.
            If dValue <= 0 Then 'If smaller than or equal to zero, set the maximum to 1.

                dValue = 1
            End If

            dMax = dValue 'Set the maximum value.

            ' Setting the value again clamps it to the new maximum and updates the label and the
            ' fill width.
            Me.Value = dCurrent

            'Redraws the ProgressBar.
            Me.Invalidate()

        End Set
    End Property

    ''' <summary>
    ''' Handles the OnPaint Event.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks>Draws the ProgressBar.</remarks>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim brBrush As Brush = New SolidBrush(Me.ForeColor)

        ' The white overlay fades from alpha 150 to fully clear along the diagonal, giving the
        ' fill its gloss.
        Dim lgbTransparent As New System.Drawing.Drawing2D.LinearGradientBrush( _
        New Rectangle(0, 0, Me.Width, Me.Height), Color.FromArgb(150, Color.White), _
        Color.FromArgb(0, Color.White), Drawing2D.LinearGradientMode.ForwardDiagonal)

        Dim iWidth As Integer = CInt((dCurrent / dMax) * Me.Width) 'Get the current Width of the ProgressBar.

        e.Graphics.FillRectangle(brBrush, 0, 0, iWidth, Me.Height) 'Draw the ProgressBar.
        ' The gloss is drawn after the solid fill so that it lies on top. Drawn first, it would be
        ' covered.
        e.Graphics.FillRectangle(lgbTransparent, 0, 0, iWidth, Me.Height)

        brBrush.Dispose() 'Dispose the brush to prevent memory leaks.
        lgbTransparent.Dispose() 'Dispose the brush to prevent memory leaks.

    End Sub

    ''' <summary>
    ''' Handles the SizeChanged event of the control.
    ''' </summary>
    ''' <param name="sender">The object that raised the event.</param>
    ''' <param name="e">An EventArgs object containing information about the event.</param>
    ''' <remarks>Resize the ProgressBar when the Control has changed size.</remarks>
    Private Sub ProgressBar_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged

        Me.Label1.Location = New Point(CInt(Me.Width / 2 - Me.Label1.Width / 2), CInt(Me.Height / 2 - Me.Label1.Height / 2)) 'Set the Location to the middle of the control.

    End Sub

End Class
