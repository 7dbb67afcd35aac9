' Geometry and text layout of the stamp. All sizes and positions are in mm, with y growing downward.
Namespace Global.SplConvertor
    Public Enum AreaPosition
        LeftButton ' Угол (xLeft, yTop)
    End Enum

    Public Class PointD
        Public x As Double
        Public y As Double
        Public Sub New(_x As Double, _y As Double)
            x = _x
            y = _y
        End Sub
        Public Function Clone() As PointD
            Return New PointD(x, y)
        End Function
        Public Sub Move(dltX As Double, dltY As Double)
            x += dltX
            y += dltY
        End Sub
    End Class

    Public Class RectangleD
        Public xLeft As Double
        Public yTop As Double
        Public width As Double
        Public height As Double
        Public Sub New(x As Double, y As Double, _width As Double, _height As Double)
            xLeft = x
            yTop = y
            width = _width
            height = _height
        End Sub
        ReadOnly Property xRight As Double
            Get
                Return xLeft + width
            End Get
        End Property
        ReadOnly Property yBottom As Double
            Get
                Return yTop + height
            End Get
        End Property
        ReadOnly Property yCenter As Double
            Get
                Return yTop + height / 2
            End Get
        End Property
        Public Function Clone() As RectangleD
            Return New RectangleD(xLeft, yTop, width, height)
        End Function
        Public Function Union(R As RectangleD) As RectangleD
            Dim x As Double = Math.Min(xLeft, R.xLeft)
            Dim y As Double = Math.Min(yTop, R.yTop)
            Return New RectangleD(x, y, Math.Max(xRight, R.xRight) - x, Math.Max(yBottom, R.yBottom) - y)
        End Function
        ''' <summary>
        ''' Grows the rectangle by dlt on every side.
        ''' </summary>
        Public Sub Expand(dlt As Double)
            xLeft -= dlt
            yTop -= dlt
            width += 2 * dlt
            height += 2 * dlt
        End Sub
        Public Sub Move(dltX As Double, dltY As Double)
            xLeft += dltX
            yTop += dltY
        End Sub
        Public Function AreaPoint(Position As AreaPosition) As PointD
            ' LeftButton is the only position
            Return New PointD(xLeft, yTop)
        End Function
        ''' <summary>
        ''' True when a clip is given and this rectangle lies wholly outside it.
        ''' </summary>
        Friend Function IsOutside(Clip As RectangleD) As Boolean
            Return Clip IsNot Nothing AndAlso (xRight < Clip.xLeft OrElse xLeft > Clip.xRight OrElse yBottom < Clip.yTop OrElse yTop > Clip.yBottom)
        End Function
        ''' <summary>
        ''' Fills the rectangle and draws the chosen sides, at (position - view) * ScaleFactor in mm.
        ''' </summary>
        Public Sub DrawRectangleD(g As Graphics, ViewX As Double, ViewY As Double, ScaleFactor As Double, PenWidth As Double, LineColor As Color, FillColor As Color, Clip As RectangleD,
                                  DrawLeft As Boolean, DrawTop As Boolean, DrawRight As Boolean, DrawBottom As Boolean)
            If IsOutside(Clip) Then Return
            Dim oldPgUnit = g.PageUnit
            g.PageUnit = GraphicsUnit.Millimeter
            Dim x1 As Single = (xLeft - ViewX) * ScaleFactor
            Dim y1 As Single = (yTop - ViewY) * ScaleFactor
            Dim x2 As Single = (xRight - ViewX) * ScaleFactor
            Dim y2 As Single = (yBottom - ViewY) * ScaleFactor
            Using B As New SolidBrush(FillColor), P As New Pen(LineColor, PenWidth * ScaleFactor)
                g.FillRectangle(B, x1, y1, x2 - x1, y2 - y1)
                If DrawLeft Then g.DrawLine(P, x1, y1, x1, y2)
                If DrawTop Then g.DrawLine(P, x1, y1, x2, y1)
                If DrawRight Then g.DrawLine(P, x2, y1, x2, y2)
                If DrawBottom Then g.DrawLine(P, x1, y2, x2, y2)
            End Using
            g.PageUnit = oldPgUnit
        End Sub
    End Class

    Public Class SpecialConverter
        Public Enum splFormatType
            TextPoints ' Размер шрифта в типографских пунктах
        End Enum

        Public Class splTxtFormat
            Public Size As Double
            Public Font As String ' Имя шрифта
            Public Bold As Boolean
            Public Italic As Boolean
            ''' <summary>
            ''' Every caller passes TextPoints, and Nothing, False and 0 for the third, seventh and
            ''' eighth arguments; nothing is built on those three.
            ''' </summary>
            Public Sub New(FormatType As splFormatType, _Size As Double, Reserved As Object, _Font As String, _Bold As Boolean, _Italic As Boolean, Flag As Boolean, Number As Integer)
                Size = _Size
                Font = _Font
                Bold = _Bold
                Italic = _Italic
            End Sub
            Friend Function GdiFont(ScaleFactor As Double) As Drawing.Font
                Dim Style As FontStyle = If(Bold, FontStyle.Bold, FontStyle.Regular) Or If(Italic, FontStyle.Italic, FontStyle.Regular)
                Return New Drawing.Font(Font, CSng(Size * ScaleFactor), Style, GraphicsUnit.Point)
            End Function
        End Class

        Public Class splTxtPart
            Public Txt As String
            Public Format As splTxtFormat
            Public BoundRect As RectangleD
        End Class

        Public Class splTxtLine
            Public LineStart As PointD ' Левый нижний угол строки
            Public lineArea As RectangleD
            Public Parts As New List(Of splTxtPart)
            Public Sub Move(dltX As Double, dltY As Double)
                LineStart.Move(dltX, dltY)
                lineArea.Move(dltX, dltY)
                For Each P In Parts
                    P.BoundRect.Move(dltX, dltY)
                Next
            End Sub
        End Class

        ''' <summary>
        ''' A text of one format, split into lines at its line breaks.
        ''' </summary>
        Public Class splDrawText
            Public Format As splTxtFormat
            Public SrcText As String = ""
            Public Lines As New List(Of splTxtLine)
            Public Sub New()
            End Sub
            ''' <summary>
            ''' With a Graphics the lines are laid out at once from FirstLineStart.
            ''' </summary>
            Public Sub New(_Format As splTxtFormat, Flag As Boolean, Optional _SrcText As String = "", Optional FirstLineStart As PointD = Nothing, Optional g As Graphics = Nothing)
                Format = _Format
                SrcText = _SrcText
                If g IsNot Nothing Then CalculatePositions(g, If(FirstLineStart, New PointD(0, 0)), Flag)
            End Sub
            ''' <summary>
            ''' The union of the lines; Nothing before CalculatePositions.
            ''' </summary>
            ReadOnly Property txtArea As RectangleD
                Get
                    If Lines.Count = 0 Then Return Nothing
                    Dim a As RectangleD = Lines(0).lineArea.Clone()
                    For j = 1 To Lines.Count - 1
                        a = a.Union(Lines(j).lineArea)
                    Next
                    Return a
                End Get
            End Property
            ''' <summary>
            ''' Measures each line of the source text with g in the format's font and stacks the
            ''' lines downward: the first line's lower left corner is at Start. An empty text gives
            ''' one empty line. Every caller passes Flag as False, and nothing is built on it.
            ''' Text is measured in pixels and turned into mm with g's resolution, since Mono's
            ''' libgdiplus ignores the page unit for text.
            ''' </summary>
            Public Sub CalculatePositions(g As Graphics, Start As PointD, Flag As Boolean)
                Dim oldPgUnit = g.PageUnit
                g.PageUnit = GraphicsUnit.Pixel
                Lines = New List(Of splTxtLine)
                Using F As Drawing.Font = Format.GdiFont(1)
                    Dim h As Double = F.GetHeight(g) / g.DpiY * 25.4
                    For Each S In SrcText.Split(New String() {vbCrLf, vbCr, vbLf}, StringSplitOptions.None)
                        Dim L As New splTxtLine
                        L.LineStart = New PointD(Start.x, Start.y + Lines.Count * h)
                        L.lineArea = New RectangleD(Start.x, L.LineStart.y - h, g.MeasureString(S, F).Width / g.DpiX * 25.4, h)
                        L.Parts.Add(New splTxtPart With {.Txt = S, .Format = Format, .BoundRect = L.lineArea.Clone()})
                        Lines.Add(L)
                    Next
                End Using
                g.PageUnit = oldPgUnit
            End Sub
            Public Sub Move(dltX As Double, dltY As Double)
                For Each L In Lines
                    L.Move(dltX, dltY)
                Next
            End Sub
            Public Sub MoveToNewAreaPosition(newLinkPoint As PointD, LinkPosition As AreaPosition)
                Dim P As PointD = txtArea.AreaPoint(LinkPosition)
                Move(newLinkPoint.x - P.x, newLinkPoint.y - P.y)
            End Sub
            ''' <summary>
            ''' Draws each part's text at (position - view) * ScaleFactor mm, the font size times
            ''' ScaleFactor, in pixels as CalculatePositions measures it. A clip of Nothing draws all.
            ''' </summary>
            Public Sub Draw(g As Graphics, ViewX As Double, ViewY As Double, ScaleFactor As Double, Optional Clip As RectangleD = Nothing)
                Dim oldPgUnit = g.PageUnit
                g.PageUnit = GraphicsUnit.Pixel
                For Each L In Lines
                    For Each P In L.Parts
                        If P.BoundRect.IsOutside(Clip) Then Continue For
                        Using F As Drawing.Font = P.Format.GdiFont(ScaleFactor)
                            g.DrawString(P.Txt, F, Brushes.Black, CSng((P.BoundRect.xLeft - ViewX) * ScaleFactor / 25.4 * g.DpiX), CSng((P.BoundRect.yTop - ViewY) * ScaleFactor / 25.4 * g.DpiY))
                        End Using
                    Next
                Next
                g.PageUnit = oldPgUnit
            End Sub
        End Class
    End Class
End Namespace
