''' <summary>
''' Displays a rubber band
''' </summary>
Public Class RubberBand

    ''' <summary>
    ''' Only SolidBox uses BackColor; both frame styles always draw in black.
    ''' </summary>
    Public Enum RubberBandStyle
        DashedLine
        ThickLine
        SolidBox          ' Just inverts the background
    End Enum

    Public Enum RubberBandState
        Inactive
        FirstTime
        Active
    End Enum

    ''' <summary>
    ''' Base is the anchor fixed by Start and Extent follows the pointer, both in BaseControl client
    ''' coordinates.
    ''' </summary>
    Private BasePoint As Point
    Private ExtentPoint As Point
    ''' <summary>
    ''' Starts as Inactive, the enum's zero value, so Stretch calls made before any Start are
    ''' ignored.
    ''' </summary>
    Private CurrentState As RubberBandState
    Private BaseControl As Control

    Public Style As RubberBandStyle
    Public BackColor As Color

    Public Sub New(ByVal useControl As Control, Optional ByVal useStyle As RubberBandStyle = RubberBandStyle.DashedLine)

        BaseControl = useControl
        Style = useStyle
        BackColor = Color.Black
    End Sub

    Public Sub New(ByVal useControl As Control, ByVal useStyle As RubberBandStyle, _
        ByVal useColor As Color)

        BaseControl = useControl
        Style = useStyle
        BackColor = useColor
    End Sub

    ''' <summary>
    ''' Orders the corners so width and height are never negative: base (50,40) with extent (10,70)
    ''' gives X=10, Y=40, Width=40, Height=30.
    ''' </summary>
    Public ReadOnly Property Rectangle() As Rectangle

        Get
            Dim retVal As Rectangle

            retVal.X = IIf(BasePoint.X < ExtentPoint.X, BasePoint.X, ExtentPoint.X)
            retVal.Y = IIf(BasePoint.Y < ExtentPoint.Y, BasePoint.Y, ExtentPoint.Y)
            retVal.Width = Math.Abs(ExtentPoint.X - BasePoint.X)
            retVal.Height = Math.Abs(ExtentPoint.Y - BasePoint.Y)

            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Nothing is drawn here; FirstTime tells the next Stretch there is no earlier frame to erase.
    ''' </summary>
    Public Sub Start(ByVal x As Integer, ByVal y As Integer)

        BasePoint.X = x
        BasePoint.Y = y
        ExtentPoint.X = x
        ExtentPoint.Y = y
        Normalize(BasePoint)
        CurrentState = RubberBandState.FirstTime
    End Sub

    ''' <summary>
    ''' Reversible drawing toggles screen pixels, so drawing the same rectangle twice removes it;
    ''' the Active branch erases the old frame, moves the extent, then draws the new one.
    ''' </summary>
    Public Sub Stretch(ByVal x As Integer, ByVal y As Integer)

        Dim newPt As New Point(x, y)

        Normalize(newPt)

        Select Case CurrentState

            Case RubberBandState.Inactive

                Exit Sub
            Case RubberBandState.FirstTime

                ExtentPoint = newPt
                DrawTheRectangle()
                CurrentState = RubberBandState.Active
            Case RubberBandState.Active

                DrawTheRectangle()
                ExtentPoint = newPt
                DrawTheRectangle()
        End Select
    End Sub

    ''' <summary>
    ''' Only stops tracking; the last frame drawn stays on screen until that area is repainted.
    ''' </summary>
    Public Sub Finish()

        CurrentState = RubberBandState.Inactive
    End Sub

    ''' <summary>
    ''' Clamps into the client area, 0 to size minus 1: with a 200-pixel-wide client, x=250 becomes
    ''' 199 and x=-5 becomes 0.
    ''' </summary>
    Private Sub Normalize(ByRef whichPoint As Point)

        If whichPoint.X < 0 Then whichPoint.X = 0
        If whichPoint.X >= BaseControl.ClientSize.Width Then whichPoint.X = BaseControl.ClientSize.Width - 1

        If whichPoint.Y < 0 Then whichPoint.Y = 0
        If whichPoint.Y >= BaseControl.ClientSize.Height Then whichPoint.Y = BaseControl.ClientSize.Height - 1
    End Sub

    ''' <summary>
    ''' Converts both corners to screen coordinates because the ControlPaint reversible methods draw
    ''' on the screen, not inside the control; width and height are not reordered here.
    ''' </summary>
    Private Sub DrawTheRectangle()

        Dim rectInScreenCoords As Rectangle
        Dim ptBaseScreen As Point
        Dim ptExtentScreen As Point

        ptBaseScreen = BaseControl.PointToScreen(BasePoint)
        ptExtentScreen = BaseControl.PointToScreen(ExtentPoint)
        rectInScreenCoords.X = ptBaseScreen.X
        rectInScreenCoords.Y = ptBaseScreen.Y
        rectInScreenCoords.Width = ptExtentScreen.X - ptBaseScreen.X
        rectInScreenCoords.Height = ptExtentScreen.Y - ptBaseScreen.Y

        Select Case Style

            Case RubberBandStyle.DashedLine

                ControlPaint.DrawReversibleFrame(rectInScreenCoords, Color.Black, FrameStyle.Dashed)
            Case RubberBandStyle.ThickLine

                ControlPaint.DrawReversibleFrame(rectInScreenCoords, Color.Black, FrameStyle.Thick)
            Case RubberBandStyle.SolidBox

                ControlPaint.FillReversibleRectangle(rectInScreenCoords, BackColor)
        End Select
    End Sub

End Class
