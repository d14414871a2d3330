' Frames another form and keeps that form inside the frame's padding as either window moves,
' resizes, shows or hides. AttachHost subscribes to the hosted form's visibility, close, move and
' size events, while the overrides of OnMove, OnSizeChanged and OnVisibleChanged push the frame's
' own changes back to the form. The two move handlers set each other's positions, so m_moving
' stops them from bouncing the change back and forth. Every offset is read from m_padding, a copy
' of Padding refreshed in OnPaddingChanged. CreateFrameBitmap builds the frame picture by slicing
' FrameBitmap into corners, edges and an optional center.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports ComponentFactory
Imports ComponentFactory.Krypton.Toolkit

''' <summary>
''' Implements a padded frame window that acts as host for another form.
''' </summary>
''' <remarks>
''' The hosted form follows the frame when it is moved, resized, shown or hidden.
''' </remarks>
Public Class PaddedFormHost
    Inherits KryptonDragPanel

#Region "Instance Fields"
    ''' <summary>
    ''' Only a switch to Framed has any effect in the setter; Standard changes nothing.
    ''' </summary>
    Private m_paddingMode As PaddingMode2 = PaddingMode2.Standard
    Private m_drawCenter As Boolean
    ''' <summary>
    ''' SizeFromHost grows the frame around the form, SizeHostFromSelf shrinks the form into the
    ''' frame, and Unsized matches no case in AdjustDropWindow, so neither side is resized.
    ''' </summary>
    Private m_sizeSync As SizeSyncMode = SizeSyncMode.SizeFromHost
    ''' <summary>
    ''' Protected so that subclasses overriding AttachHost can read the form.
    ''' </summary>
    Protected m_hostForm As Form
    ''' <summary>
    ''' Set in OnFormClosing so that HandleWindowClosed does not call Close on a frame that is
    ''' already closing.
    ''' </summary>
    Private m_closed As Boolean
    ''' <summary>
    ''' Guard shared by HandleHostMoving and OnMove so that a move made by one does not trigger the
    ''' other in return.
    ''' </summary>
    Private m_moving As Boolean
    ''' <summary>
    ''' Stays at zero until Padding first changes, so offsets are zero until then.
    ''' </summary>
    Private m_padding As System.Windows.Forms.Padding
#End Region

    ''' <summary>
    ''' The cached padding must be updated before AdjustDropWindow reads it. For example, Framed
    ''' sets Padding(17, 16, 23, 24); with SizeFromHost a 300x200 form then gets a 340x240 frame
    ''' (300+17+23, 200+16+24).
    ''' </summary>
    Protected Overrides Sub OnPaddingChanged(ByVal e As System.EventArgs)
        MyBase.OnPaddingChanged(e)
        m_padding = Me.Padding
        AdjustDropWindow()
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Gets and sets the way the sizes of the frame and the hosted form are kept in step.
    ''' </summary>
    Public Property SizeSync() As SizeSyncMode
        Get
            Return m_sizeSync
        End Get
        Set(ByVal value As SizeSyncMode)
            ' Returning early on an equal value skips a needless resize pass.
            If (m_sizeSync = value) Then Return
            m_sizeSync = value
            AdjustDropWindow()
        End Set
    End Property

    ''' <summary>
    ''' Gets and sets if the center of the frame image is drawn.
    ''' </summary>
    Public Property DrawCenter() As Boolean
        Get
            Return m_drawCenter
        End Get
        Set(ByVal value As Boolean)
            ' Returning early on an equal value skips a needless redraw.
            If (m_drawCenter = value) Then Return
            m_drawCenter = value
            RefreshFrame()
        End Set
    End Property

    ''' <summary>
    ''' Gets and sets the hosted form.
    ''' </summary>
    Public Property HostForm() As Form
        Get
            Return m_hostForm
        End Get
        Set(ByVal value As Form)
            m_hostForm = value
            ' No form is shown here; OnVisibleChanged shows it when the frame becomes visible.
            AttachHost()
        End Set
    End Property

    ''' <summary>
    ''' Gets and sets the padding style of the frame.
    ''' </summary>
    Public Property PaddingMode() As PaddingMode2
        Get
            Return m_paddingMode
        End Get
        Set(ByVal value As PaddingMode2)
            If (m_paddingMode = value) Then Return
            'Save new value
            m_paddingMode = value

            ' The frame image and padding are set only at run time, not in the designer.
            If (Not DesignMode) Then
                If m_paddingMode = PaddingMode2.Framed Then
                    m_frameImage = Resources2.GlassFrameImage
                    ' Setting Padding raises OnPaddingChanged, which updates m_padding and resizes
                    ' through AdjustDropWindow.
                    Padding = New Padding(17, 16, 23, 24)
                End If
            End If
        End Set
    End Property
#End Region

    Protected Overridable Sub AttachHost()
        If (m_hostForm IsNot Nothing) Then
            ' Manual placement makes the form keep the Location that the frame assigns, and the
            ' form gets no taskbar button of its own.
            m_hostForm.StartPosition = FormStartPosition.Manual
            m_hostForm.ShowInTaskbar = False
            ' Brings the sizes into step before the size handler is attached.
            AdjustDropWindow()
            AddHandler m_hostForm.VisibleChanged, AddressOf HandleWindowVisibleChanged
            AddHandler m_hostForm.FormClosed, AddressOf HandleWindowClosed
            AddHandler m_hostForm.Move, AddressOf HandleHostMoving
            AddHandler m_hostForm.SizeChanged, AddressOf HandleHostSizeChanged
        End If
    End Sub

    ''' <summary>
    ''' Nine-slice scaling: the corners are copied at their own size, the edges are stretched along
    ''' one axis, and the center is stretched both ways only when DrawCenter is on. For example,
    ''' with a 100x100 source, top 16 and bottom 24, the left edge's 60-pixel-high strip is
    ''' stretched to 200 pixels in a 240-high frame.
    ''' </summary>
    Protected Overrides Function CreateFrameBitmap() As Bitmap
        'Reuse the frame image when it already fits
        If m_drawCenter AndAlso FrameBitmap.Size = Size Then
            ' With the center drawn and equal sizes, slicing would reproduce the source pixel for
            ' pixel, so the source is returned as is.
            Return FrameBitmap
        End If

        Dim srcWidth As Integer = FrameBitmap.Width
        Dim srcHeight As Integer = FrameBitmap.Height
        Dim dstWidth As Integer = Me.Width
        Dim dstHeight As Integer = Me.Height
        ' A new 32bpp ARGB bitmap starts out transparent, so the center stays see-through when it
        ' is not drawn.
        Dim bmp As New Bitmap(dstWidth, dstHeight, PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(bmp)

        'Corners
        g.DrawImage(FrameBitmap, New Rectangle(0, 0, m_padding.Left, m_padding.Top), New Rectangle(0, 0, m_padding.Left, m_padding.Top), GraphicsUnit.Pixel)
        g.DrawImage(FrameBitmap, New Rectangle(0, dstHeight - m_padding.Bottom, m_padding.Left, m_padding.Bottom), New Rectangle(0, srcHeight - m_padding.Bottom, m_padding.Left, m_padding.Bottom), GraphicsUnit.Pixel)
        g.DrawImage(FrameBitmap, New Rectangle(dstWidth - m_padding.Right, 0, m_padding.Right, m_padding.Top), New Rectangle(srcWidth - m_padding.Right, 0, m_padding.Right, m_padding.Top), GraphicsUnit.Pixel)
        g.DrawImage(FrameBitmap, New Rectangle(dstWidth - m_padding.Right, dstHeight - m_padding.Bottom, m_padding.Right, m_padding.Bottom), New Rectangle(srcWidth - m_padding.Right, srcHeight - m_padding.Bottom, m_padding.Right, m_padding.Bottom), GraphicsUnit.Pixel)

        'Edges
        g.DrawImage(FrameBitmap, New Rectangle(0, m_padding.Top, m_padding.Left, dstHeight - m_padding.Top - m_padding.Bottom), New Rectangle(0, m_padding.Top, m_padding.Left, srcHeight - m_padding.Top - m_padding.Bottom), GraphicsUnit.Pixel)
        g.DrawImage(FrameBitmap, New Rectangle(m_padding.Left, 0, dstWidth - m_padding.Left - m_padding.Right, m_padding.Top), New Rectangle(m_padding.Left, 0, srcWidth - m_padding.Left - m_padding.Right, m_padding.Top), GraphicsUnit.Pixel)
        g.DrawImage(FrameBitmap, New Rectangle(dstWidth - m_padding.Right, m_padding.Top, m_padding.Right, dstHeight - m_padding.Top - m_padding.Bottom), New Rectangle(srcWidth - m_padding.Right, m_padding.Top, m_padding.Right, srcHeight - m_padding.Top - m_padding.Bottom), GraphicsUnit.Pixel)
        g.DrawImage(FrameBitmap, New Rectangle(m_padding.Left, dstHeight - m_padding.Bottom, dstWidth - m_padding.Left - m_padding.Right, m_padding.Bottom), New Rectangle(m_padding.Left, srcHeight - m_padding.Bottom, srcWidth - m_padding.Left - m_padding.Right, m_padding.Bottom), GraphicsUnit.Pixel)

        'Center
        If m_drawCenter Then
            g.DrawImage(FrameBitmap, New Rectangle(m_padding.Left, m_padding.Top, dstWidth - m_padding.Left - m_padding.Right, dstHeight - m_padding.Top - m_padding.Bottom), New Rectangle(m_padding.Left, m_padding.Top, srcWidth - m_padding.Left - m_padding.Right, srcHeight - m_padding.Top - m_padding.Bottom), GraphicsUnit.Pixel)
        End If

        g.Dispose()
        Return bmp
    End Function

    ''' <summary>
    ''' In both modes the size is written only when it differs. Setting the form's size raises
    ''' HandleHostSizeChanged, which runs this method again, and that second pass finds equal sizes
    ''' and stops.
    ''' </summary>
    Private Sub AdjustDropWindow()
        'Can only adjust if we have a valid window
        If (m_hostForm Is Nothing) Then Return

        Dim winSize As Size

        Select Case (m_sizeSync)
            Case SizeSyncMode.SizeHostFromSelf
                'Does our size differ from the window...then resize
                winSize = New Size((Size.Width - m_padding.Left - m_padding.Right), Size.Height - m_padding.Top - m_padding.Bottom)
                If (m_hostForm.Size <> winSize) Then m_hostForm.Size = winSize

            Case SizeSyncMode.SizeFromHost
                'Size the frame around the hosted form
                Dim thisSize As New Size(m_hostForm.Width + m_padding.Left + m_padding.Right, m_hostForm.Height + m_padding.Top + m_padding.Bottom)
                If (Size <> thisSize) Then Size = thisSize
        End Select
    End Sub

    ''' <summary>
    ''' Only SizeHostFromSelf is handled here. With SizeFromHost the frame follows the form through
    ''' HandleHostSizeChanged instead.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)

        If (m_sizeSync = SizeSyncMode.SizeHostFromSelf) AndAlso (m_hostForm IsNot Nothing) Then
            Dim winSize As New Size((Size.Width - m_padding.Left - m_padding.Right), Size.Height - m_padding.Top - m_padding.Bottom)
            If (m_hostForm.Size <> winSize) Then m_hostForm.Size = winSize
        End If
        RefreshFrame()
    End Sub

    ''' <summary>
    ''' Handles the VisibleChanged event of the hosted form.
    ''' </summary>
    ''' <param name="sender">Source of the event.</param>
    ''' <param name="e">An EventArgs that contains the event data.</param>
    Private Sub HandleWindowVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Hiding the form hides the frame, but showing the form does not show the frame.
        If (Not m_hostForm.Visible AndAlso Me.Visible) Then Hide()
    End Sub
    Private Sub HandleWindowClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' Closing the hosted form closes the frame too.
        If (Not m_closed) Then Close()
    End Sub
    Private Sub HandleHostMoving(ByVal sender As Object, ByVal e As EventArgs)
        If (Not m_moving) Then
            m_moving = True
            ' The frame sits up-left of the form by the padding. For example, a form at (217,116)
            ' with left 17 and top 16 puts the frame at (200,100).
            Location = New Point(m_hostForm.Location.X - m_padding.Left, m_hostForm.Location.Y - m_padding.Top)
            m_moving = False
        End If
    End Sub
    Private Sub HandleHostSizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        AdjustDropWindow()
    End Sub
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        m_closed = True
    End Sub
    Protected Overrides Sub OnMove(ByVal e As System.EventArgs)
        MyBase.OnMove(e)

        If ((m_hostForm IsNot Nothing) AndAlso (Not m_moving)) Then
            m_moving = True
            ' This is the inverse of HandleHostMoving: form = frame + padding.
            m_hostForm.Location = New Point(Location.X + m_padding.Left, Location.Y + m_padding.Top)
            m_moving = False
        End If
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)

        'Are we being shown/hidden?
        If (m_hostForm IsNot Nothing) Then

            If Me.Visible Then
                ' Reads Padding directly; it equals m_padding after OnPaddingChanged. Show(Me)
                ' makes the frame the owner, so the form stays in front of it.
                m_hostForm.Location = New Point(Location.X + Padding.Left, Location.Y + Padding.Top)
                m_hostForm.Show(Me)
            Else
                ' Hiding the form raises HandleWindowVisibleChanged, which hides the frame only if
                ' it is still visible, so no loop results.
                m_hostForm.Hide()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The padding style of the frame.
    ''' </summary>
    Public Enum PaddingMode2
        Standard = 0
        Framed = 1
    End Enum

    ''' <summary>
    ''' The way the sizes of the frame and the hosted form are kept in step.
    ''' </summary>
    Public Enum SizeSyncMode
        ''' <summary>
        ''' Default mode: the frame size is derived from the hosted form.
        ''' </summary>
        SizeFromHost = 0
        SizeHostFromSelf = 1
        Unsized = 2
    End Enum
End Class
