' A plain stand-in for the ProgBarPlus progress bar control: a Control that draws a simple bar
' (a filled part for Value, or a moving block while CylonRun is on for BarType Cylon) and keeps the
' properties the program's designer code sets.
Namespace AMTWebEditNET

    Public Class ProgBarPlus
        Inherits Control

        Public Enum eBarLength
            None
        End Enum

        Public Enum eBarStyle
            PathGradient
        End Enum

        Public Enum eBarType
            Bar
            Cylon
        End Enum

        Public Enum eCornersApply
            Bar
        End Enum

        Public Enum eFillDirection
            LeftToRight
        End Enum

        Public Enum eOrientation
            Horizontal
        End Enum

        Public Enum eShape
            Square
        End Enum

        Public Enum eRotateText
            None
        End Enum

        Public Enum eTextPlacement
            Inside
        End Enum

        Public Enum eTextShow
            PercentOneDec
        End Enum

        Private intValue As Integer
        Private sngCylonPos As Single
        Private WithEvents tmrCylon As New Timer

        Public Property BarColorBlend As cBlendItems = New cBlendItems
        Public Property BarColorSolid As Color = Color.Blue
        Public Property BarColorSolidB As Color = Color.White
        Public Property BarLength As eBarLength
        Public Property BarLengthValue As Short = 25
        Public Property BarPadding As Padding
        Public Property BarStyleFill As eBarStyle
        Public Property BarStyleHatch As Drawing2D.HatchStyle
        Public Property BarStyleLinear As Drawing2D.LinearGradientMode
        Public Property BarStyleTexture As Image
        Public Property BarStyleWrapMode As Drawing2D.WrapMode
        Public Property BarType As eBarType
        Public Property BorderWidth As Short = 1
        ' Corners is read-only like a nested designer object: the designer sets its members
        Public ReadOnly Property Corners As New cCorners
        Public Property CornersApply As eCornersApply
        Public Property CylonInterval As Short = 2
        Public Property CylonMove As Single = 3
        Public Property FillDirection As eFillDirection
        Public Property FocalPoints As cFocalPoints = New cFocalPoints
        Public Property Orientation As eOrientation
        Public Property Shape As eShape
        Public Property ShapeTextFont As Font
        Public Property ShapeTextRotate As eRotateText
        Public Property TextAlignment As StringAlignment
        Public Property TextAlignmentVert As StringAlignment
        Public Property TextPlacement As eTextPlacement
        Public Property TextRotate As eRotateText
        Public Property TextShow As eTextShow

        Public Sub New()
            Me.DoubleBuffered = True
        End Sub

        Public Property Value As Integer
            Get
                Return intValue
            End Get
            Set(ByVal value As Integer)
                intValue = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' A Cylon bar keeps moving while it is visible and CylonRun is on.
        ''' </summary>
        Public Property CylonRun As Boolean
            Get
                Return tmrCylon.Enabled
            End Get
            Set(ByVal value As Boolean)
                tmrCylon.Interval = 40
                tmrCylon.Enabled = value
            End Set
        End Property

        Private Sub tmrCylon_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrCylon.Tick
            If BarType = eBarType.Cylon And Visible Then
                sngCylonPos = sngCylonPos + CylonMove
                If sngCylonPos > Width Then sngCylonPos = -Width \ 4
                Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Paints only a solid rectangle in BarColorSolid on BarColorSolidB, with a grey
        ''' single-pixel border whenever BorderWidth is above zero. The blend, focal point, style,
        ''' shape, corner and text properties above are stored but never drawn, unlike ProgBarPlus,
        ''' which draws with them.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim rctBar As Rectangle

            e.Graphics.Clear(BarColorSolidB)
            If BarType = eBarType.Cylon Then
                rctBar = New Rectangle(CInt(sngCylonPos), 0, Math.Max(1, Width \ 4), Height)
            Else
                rctBar = New Rectangle(0, 0, CInt(Width * Math.Min(Math.Max(Value, 0), 100) / 100), Height)
            End If
            Using brsBar As New SolidBrush(BarColorSolid)
                e.Graphics.FillRectangle(brsBar, rctBar)
            End Using
            If BorderWidth > 0 Then
                ControlPaint.DrawBorder(e.Graphics, ClientRectangle, Color.Gray, ButtonBorderStyle.Solid)
            End If
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then tmrCylon.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

    ''' <summary>
    ''' Corner radii of the bar and border.
    ''' </summary>
    Public Class cCorners
        Public Property All As Short
        Public Property LowerLeft As Short
        Public Property LowerRight As Short
        Public Property UpperLeft As Short
        Public Property UpperRight As Short
    End Class

    ''' <summary>
    ''' Colours and their positions (0 to 1) of a gradient bar.
    ''' </summary>
    Public Class cBlendItems
        Public Property iColor As Color()
        Public Property iPoint As Single()
    End Class

    ''' <summary>
    ''' Centre and focus scales of a path-gradient bar.
    ''' </summary>
    Public Class cFocalPoints
        Public Property CenterPoint As PointF
        Public Property FocusScales As PointF
    End Class

End Namespace
