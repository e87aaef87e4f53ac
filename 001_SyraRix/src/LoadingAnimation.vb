Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Threading

''' <summary>
''' Spinner control that renders each frame into a 24-bit back buffer, then copies it to the screen.
''' A System.Threading.Timer advances the step, and each step turns the whole ring by one bar
''' position.
''' </summary>
Public Class LoadingAnimation

    Inherits Control

#Region "Fields"
    '''----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Holds the backbuffer bitmap
    ''' </summary>
    '''----------------------------------------------------------------------------------------------------
    Private m_bBackBuffer As Bitmap

    '''----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Holds the current animation step
    ''' </summary>
    '''----------------------------------------------------------------------------------------------------
    Private m_intAnimationStep As Integer

    '''----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Holds the property value for NumBars
    ''' </summary>
    '''----------------------------------------------------------------------------------------------------
    Private m_intPropNumBars As Integer = 12

    '''----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Holds the property value for Interval
    ''' </summary>
    '''----------------------------------------------------------------------------------------------------
    Private m_intPropInterval As Integer = 100

    '''----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Holds the property value for HighQuality
    ''' </summary>
    '''----------------------------------------------------------------------------------------------------
    Private m_blnPropHighQuality As Boolean = True

    '''----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Holds the property value for FixedAspect
    ''' </summary>
    '''----------------------------------------------------------------------------------------------------
    Private m_blnPropFixedAspect As Boolean = False

    '''----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Holds the timer
    ''' </summary>
    '''----------------------------------------------------------------------------------------------------
    Private m_tTimer As System.Threading.Timer
#End Region

#Region "Properties"
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves or sets the number of bars used to draw the spinner. Note that after
    ''' setting this property, the control will immediately repaint.
    ''' </summary>
    ''' <value>A value between 1 and 100</value>
    ''' <remarks>
    ''' Property  : NumBars
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    <System.ComponentModel.DefaultValue(12)> _
    Public Property NumBars() As Integer
        Get
            ' NumBars is the modulus of the animation step and the divisor for each bar's angle
            ' and alpha, so all three change together when it is set.
            Return m_intPropNumBars
        End Get
        Set(ByVal value As Integer)
            ' Check whether the value actually changes
            If m_intPropNumBars <> value Then

                ' Set the new value
                m_intPropNumBars = value

                ' Invalidate the control to repaint the control using the new property value
                Invalidate()
            End If
        End Set
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves or sets the number of milliseconds between animation updates
    ''' </summary>
    ''' <value>A value between 1 and the maximum value of System.Int32</value>
    ''' <remarks>
    ''' Property  : Interval
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    <System.ComponentModel.DefaultValue(100)> _
    Public Property Interval() As Integer
        Get
            Return m_intPropInterval
        End Get
        Set(ByVal value As Integer)

            ' Set the new value
            m_intPropInterval = value

            ' Reset the timer with the new interval value
            m_tTimer.Change(value, value)
        End Set
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves or sets whether the control should be drawn using high quality graphics 
    ''' settings.
    ''' </summary>
    ''' <value>True or False</value>
    ''' <remarks>
    ''' Property  : HighQuality
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    <System.ComponentModel.DefaultValue(True)> _
    Public Property HighQuality() As Boolean
        Get
            Return m_blnPropHighQuality
        End Get
        Set(ByVal value As Boolean)

            ' Check whether the value actually changes
            If m_blnPropHighQuality <> value Then

                ' Set the new value
                m_blnPropHighQuality = value

                ' Invalidate the control to repaint the control using the new property value
                Invalidate()
            End If
        End Set
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves or sets whether the control maintains a fixed aspect ratio like a circle.
    ''' </summary>
    ''' <value>True or False</value>
    ''' <remarks>
    ''' Property  : FixedAspect
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    <System.ComponentModel.DefaultValue(False)> _
    Public Property FixedAspect() As Boolean
        Get
            Return m_blnPropFixedAspect
        End Get
        Set(ByVal value As Boolean)

            ' Check whether the value actually changes
            If m_blnPropFixedAspect <> value Then

                ' Set the new value
                m_blnPropFixedAspect = value

                ' Invalidate the control to repaint the control using the new property value
                Invalidate()
            End If
        End Set
    End Property
#End Region

#Region "Methods"
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Class constructor
    ''' </summary>
    ''' <remarks>
    ''' Constructor : New
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Public Sub New()

        ' The timer starts here, before the control has a handle. Its callback runs on a
        ' thread-pool thread, and the first tick comes one Interval after construction.
        MyBase.New()

        ' Specify that the control paints all its pixels and enable the 
        ' Control.OnPaint() callback
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)

        ' Create a timer that calls TimerExpire on every interval
        m_tTimer = New System.Threading.Timer(New TimerCallback(AddressOf TimerExpire), Nothing, m_intPropInterval, m_intPropInterval)

    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Called when the timer expires
    ''' </summary>
    ''' <param name="state"></param>
    ''' <remarks>
    ''' Method    : TimerExpire
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Private Sub TimerExpire(ByVal state As Object)

        ' Increase to point to the next animation step
        m_intAnimationStep = (m_intAnimationStep + 1) Mod m_intPropNumBars

        ' Force a repaint of the control to reflect the current step
        Me.Invalidate()
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Called when the control is resized
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' Method    : OnResize
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)

        ' Call the base method
        MyBase.OnResize(e)

        ' Force a repaint of the animation
        Invalidate()
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Called when the control must paint the background
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' Method    : OnPaintBackground
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Overridden to prevent the background color to be rendered
        ' Nothing to do here since the control always paints all
        ' the background pixels in the OnPaint() method
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Called when the control must paint itself
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' Method    : OnPaint
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' Redraw the backbuffer when needed
        RedrawBackbuffer()

        ' Nothing here means no client area with a positive size has been seen yet.
        If (Not m_bBackBuffer Is Nothing) Then

            ' Draw the backbuffer
            e.Graphics.DrawImageUnscaled(m_bBackBuffer, 0, 0)

        Else

            ' Clear the background when no backbuffer is available
            e.Graphics.Clear(Me.BackColor)
        End If
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Redraws the backbuffer
    ''' </summary>
    ''' <remarks>
    ''' Method    : RedrawBackbuffer
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Private Sub RedrawBackbuffer()

        ' Static keeps this value per instance between paints. It lets a paint with an unchanged
        ' step and size reuse the buffer instead of drawing it again.
        Static intLastAnimationStep As Integer

        ' Check whether the animation step does not exceed the
        ' maximum number of allowed steps
        If (m_intAnimationStep > m_intPropNumBars) Then m_intAnimationStep = 0

        ' Stays False when the buffer exists, has the right size and shows the current step, so
        ' OnPaint copies the existing frame.
        Dim blnRedrawBackBuffer As Boolean

        ' Check whether the backbuffer is defined
        If (m_bBackBuffer Is Nothing) Then

            ' Check whether the parent control defines
            ' a client area
            If (Me.ClientSize.Width > 0) Then
                ' A client area with zero width or height, such as a minimised form, gets no
                ' bitmap because Bitmap rejects zero dimensions. OnPaint then falls back to
                ' clearing with BackColor.
                If (Me.ClientSize.Height > 0) Then

                    ' Create a backbuffer
                    blnRedrawBackBuffer = True
                    ' The format has no alpha channel. Every pixel is written opaque over
                    ' BackColor, which is why OnPaintBackground can skip painting.
                    m_bBackBuffer = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height, PixelFormat.Format24bppRgb)
                End If
            End If

        ElseIf (Not Me.ClientSize.Width = m_bBackBuffer.Width) Or _
               (Not Me.ClientSize.Height = m_bBackBuffer.Height) Then

            ' Re-create the backbuffer if the control size has changed
            blnRedrawBackBuffer = True
            ' Dispose the old bitmap before replacing it so its GDI+ memory is released now rather
            ' than at finalisation.
            m_bBackBuffer.Dispose()
            m_bBackBuffer = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height, PixelFormat.Format24bppRgb)

        ElseIf (intLastAnimationStep <> m_intAnimationStep) Then

            ' The backbuffer does not need to be re-created, but the contents
            ' does need to be updated since the animation step has changed
            blnRedrawBackBuffer = True
            ' Record the step so repaints from other causes, such as the window being uncovered,
            ' do not redraw the same frame.
            intLastAnimationStep = m_intAnimationStep
        End If

        If (blnRedrawBackBuffer) Then

            ' Initialize the matrix to rotate 
            Dim particleMatrix As New Matrix

            Dim i As Integer

            ' The step is read once, since the timer may change it on another thread while the
            ' bars of this frame are drawn
            Dim intAnimationStep As Integer = m_intAnimationStep

            ' Create a graphic path that represents the shape of one particle
            ' Rendering is done with transformations that act within a 2x2 
            ' world box
            Dim particleGraphicsPath As New GraphicsPath()
            particleGraphicsPath.StartFigure()
            ' The bar shape lies along the positive y axis, from about 0.3 to 0.85 units from the
            ' centre, with rounded ends 0.1 wide. Rotating it about the origin places it on the
            ' ring, and the empty middle of the 2x2 box forms the spinner's hole.
            particleGraphicsPath.AddArc(-0.05F, 0.75F, 0.1F, 0.1F, 0, 180)
            particleGraphicsPath.AddLine(-0.05F, 0.3F, -0.05F, 0.7F)
            particleGraphicsPath.AddArc(-0.05F, 0.3F, 0.1F, 0.1F, 180, 180)
            particleGraphicsPath.AddLine(0.05F, 0.7F, 0.05F, 0.3F)
            particleGraphicsPath.CloseFigure()

            ' This still holds when the flag is True, because both branches that set the flag also
            ' assign a bitmap.
            If (Not m_bBackBuffer Is Nothing) Then

                ' Bar i gets alpha Int(i / NumBars * 255) and angle (i + step) / NumBars * 360
                ' degrees. With 12 bars and step 2, bar 3 has alpha 63 and sits at 150 degrees.
                ' Bar 0 always has alpha 0 and is invisible, and no bar reaches full opacity,
                ' which produces the fading tail.
                Using g As Graphics = Graphics.FromImage(m_bBackBuffer)

                    ' Clear the complete area
                    g.Clear(Me.BackColor)

                    ' Set the graphics quality to be used
                    If (m_blnPropHighQuality = True) Then
                        ' High quality gives antialiased edges on the small rounded bars, at a
                        ' higher cost for every frame.
                        g.CompositingQuality = CompositingQuality.HighQuality
                        g.SmoothingMode = SmoothingMode.HighQuality
                    Else
                        ' High speed drops antialiasing, so bar edges become jagged at small
                        ' sizes.
                        g.CompositingQuality = CompositingQuality.HighSpeed
                        g.SmoothingMode = SmoothingMode.HighSpeed
                    End If

                    ' Draw the various bars
                    For i = 0 To m_intPropNumBars - 1 Step 1

                        ' Fill the next bar with a semi-transparent color value
                        Using barBrush As New System.Drawing.SolidBrush( _
                            System.Drawing.Color.FromArgb(CInt(Int(((CSng(i) / CSng(m_intPropNumBars)) * 255.0F))), _
                            ForeColor))

                            ' Release the previous bar's matrix before it is replaced
                            particleMatrix.Dispose()

                            ' When the Fixed Aspect property is enabled, a perfectly
                            ' round circle is rendered regardless the control size
                            If m_blnPropFixedAspect = True Then

                                ' Calculate the square that will render the spinner
                                ' The control size is divided by two since each bar
                                ' unit has a dimension (width/height) of 2 pixels
                                ' The offset variables specify offsets in the x and y
                                ' direction to center the spinner within the 
                                ' rectangular boundaries of the control
                                Dim intSquareSize As Integer = _
                                    CInt(Math.Min( _
                                    m_bBackBuffer.Width, _
                                    m_bBackBuffer.Height))
                                ' The offsets centre the largest square inside the buffer. For 200
                                ' x 100 the square is 100, offset X is 50 and offset Y is 0, so
                                ' the world box (-1,-1)-(1,1) maps to pixels (50,0)-(150,100) and
                                ' its centre lands at (100,50). Without FixedAspect the box
                                ' stretches to the whole buffer, and the ring becomes an ellipse.
                                Dim intOffsetX As Integer = _
                                    CInt((m_bBackBuffer.Width - intSquareSize) / 2)
                                ' Rotate prepends by default, so each bar turns in the square
                                ' world box before scaling. Bars therefore stay on the ring even
                                ' when the box is stretched.
                                Dim intOffsetY As Integer = _
                                    CInt((m_bBackBuffer.Height - intSquareSize) / 2)

                                ' Calculate the rotation transformation for each spinner
                                ' length. Note that a default bar has a height of 2 pixels
                                particleMatrix = New Matrix( _
                                     New RectangleF(-1, -1, 2, 2), _
                                     New PointF() { _
                                         New PointF(intOffsetX, intOffsetY), _
                                         New PointF(intOffsetX + intSquareSize, intOffsetY), _
                                         New PointF(intOffsetX, intOffsetY + intSquareSize)})

                            Else

                                ' Calculate the rotation transformation for each spinner
                                ' length. Note that a default bar has a height of 2 pixels
                                particleMatrix = New Matrix(New RectangleF(-1, -1, 2, 2), _
                                        New PointF() {New PointF(0, 0), New PointF(m_bBackBuffer.Width, 0), New PointF(0, m_bBackBuffer.Height)})

                            End If

                            ' Calculate the transformation for each spinner bar, the primary 
                            ' transformation defines the current bar's rotation. The 
                            ' secundary transformation rotates the current angle 
                            ' based upon the current animation step
                            particleMatrix.Rotate(((CSng(i) / CSng(m_intPropNumBars)) * 360.0F) + _
                                ((CSng(intAnimationStep) / CSng(m_intPropNumBars)) * 360.0F))

                            ' Append the transformation matrix to the graphics object
                            g.Transform = particleMatrix

                            ' Fill the path
                            g.FillPath(barBrush, particleGraphicsPath)

                        End Using
                    Next i
                End Using
            End If

            ' Release the last matrix and the path of this frame
            particleMatrix.Dispose()
            particleGraphicsPath.Dispose()
        End If
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Releases the resources used by the control. 
    ''' </summary>
    ''' <param name="disposing">True to release both managed and unmanaged resources 
    ''' False to release only unmanaged resources.</param>
    ''' <remarks>
    ''' Method    : Dispose
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' Stop the timer, which would otherwise go on firing and keep this control alive
        If (Not m_tTimer Is Nothing) Then
            m_tTimer.Dispose()
            m_tTimer = Nothing
        End If

        ' Check whether the backbuffer is defined
        If (Not m_bBackBuffer Is Nothing) Then

            ' Dispose the backbuffer
            m_bBackBuffer.Dispose()
            ' Clearing the field lets a second Dispose call skip the bitmap that is already
            ' disposed.
            m_bBackBuffer = Nothing
        End If

        ' Call the Dispose() method of the base class
        MyBase.Dispose(disposing)
    End Sub
#End Region

End Class
