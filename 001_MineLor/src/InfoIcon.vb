' Draws a 16x16 icon whose image is chosen by IconKind, and on hover shows its Text as the title
' of a tooltip window. One ToolTipForm per thread is shared by every InfoIcon on that thread. It
' is created on the first hover, retitled and moved on each hover, and hidden when the mouse
' leaves.
Imports System.Drawing.Drawing2D

Public Class InfoIcon
    Inherits Control
    ''' <summary>
    ''' ThreadStatic gives each thread its own shared tooltip window.
    ''' </summary>
    <ThreadStatic()> _
    Private Shared toolTip As ToolTipForm

    ''' <summary>
    ''' The kinds of icon, each with its own image.
    ''' </summary>
    Public Enum DisplayMode As Integer
        Information = 0
        Help = 1
        Note = 2
        Warning = 3
    End Enum


    Private _iconKind As DisplayMode = DisplayMode.Information
    ''' <summary>
    ''' This relies on _iconKind being declared above it, so the initializer sees Information.
    ''' </summary>
    Private _img As Image = GetKindImage(_iconKind)

    Private Shared Function GetKindImage(ByVal kind As DisplayMode) As Image
        Select Case kind
            Case DisplayMode.Information
                Return Resources2.InformationImage
            Case DisplayMode.Help
                Return Resources2.HelpImage
            Case DisplayMode.Note
                ' Note reuses the Information image.
                Return Resources2.InformationImage
            Case DisplayMode.Warning
                Return Resources2.WarningImage
            Case Else
                Return Nothing
        End Select
    End Function

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)
        Me.BackColor = Color.Transparent
        Me.Size = New Size(16, 16)
    End Sub

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    Public Property IconKind() As DisplayMode
        Get
            Return Me._iconKind
        End Get
        Set(ByVal value As DisplayMode)
            ' The image is fetched again and the control repainted only when the kind actually
            ' changes.
            Dim toRepaint As Boolean = _iconKind <> value
            _iconKind = value
            If toRepaint Then
                Me._img = GetKindImage(_iconKind)
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Overrides Function GetPreferredSize(ByVal proposedSize As Size) As Size
        ' The preferred size is fixed at 16x16 whatever size is proposed.
        Return New Size(16, 16)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If Me._img IsNot Nothing Then
            e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic

            GraphicsUtil.DrawImageCentered(e.Graphics, Me, Me._img)
        End If
        MyBase.OnPaint(e)
    End Sub

    Protected Overrides Sub OnMouseHover(ByVal e As EventArgs)
        ' Created on the first hover and reused after that, so only the title changes between
        ' icons.
        If toolTip Is Nothing Then
            toolTip = New ToolTipForm
        End If
        toolTip.ToolTipInfo.Title = Me.Text

        toolTip.ShowNearCursor(Me)
        MyBase.OnMouseHover(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        If toolTip IsNot Nothing Then
            toolTip.Hide()
        End If
        MyBase.OnMouseLeave(e)
    End Sub
End Class
