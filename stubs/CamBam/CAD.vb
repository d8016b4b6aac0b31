' Stand-in for the CAD host's geometry and drawing classes, not the host itself: only the members
' that the plug-in and its example call, doing the work their jobs need.

Namespace Geom
    Public Structure Point3F
        Public X, Y, Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Shared Function Distance(ByVal a As Point3F, ByVal b As Point3F) As Double
            Return Math.Sqrt((a.X - b.X) ^ 2 + (a.Y - b.Y) ^ 2 + (a.Z - b.Z) ^ 2)
        End Function
    End Structure
End Namespace

Namespace CAD
    Public Class Entity
    End Class

    ''' <summary>
    ''' A polyline's point; its bulge belongs to the segment from this point to the next:
    ''' tan(sweep / 4), positive counter-clockwise (y up), zero for a line.
    ''' </summary>
    Public Class PolylineItem
        Public Point As Point3F
        Public Bulge As Double
    End Class

    Public Class Polyline
        Inherits Entity

        Public ReadOnly Points As New List(Of PolylineItem)
        Public Closed As Boolean

        Public Sub Add(ByVal point As Point3F, ByVal bulge As Double)
            Points.Add(New PolylineItem With {.Point = point, .Bulge = bulge})
        End Sub

        Public ReadOnly Property NumSegments As Integer
            Get
                Return If(Closed, Points.Count, Math.Max(Points.Count - 1, 0))
            End Get
        End Property

        ' This stand-in caches nothing.
        Public Sub Update()
        End Sub

        ''' <summary>
        ''' Offsets an open polyline of lines and arcs, to the left of its direction for a positive
        ''' distance. Lines move, arcs keep their centre (one shrunk to the tolerance is dropped).
        ''' Neighbours that part are joined by an arc about their corner where the path turns away
        ''' from the offset side, else cut back to where they cross.
        ''' </summary>
        Public Function CreateOffsetPolyline(ByVal distance As Double, ByVal tolerance As Double) As Polyline()
            Dim result As New Polyline
            Dim lastEnd As Point3F
            For i As Integer = 0 To NumSegments - 1
                Dim s As Point3F = Points(i).Point, e As Point3F = Points(i + 1).Point, b As Double = Points(i).Bulge
                If b = 0 Then
                    Dim d As Double = distance / Point3F.Distance(s, e)
                    Dim nx As Double = (s.Y - e.Y) * d, ny As Double = (e.X - s.X) * d
                    s = New Point3F(s.X + nx, s.Y + ny, s.Z)
                    e = New Point3F(e.X + nx, e.Y + ny, e.Z)
                Else
                    Dim c As Point3F = Centre(s, e, b)
                    Dim r As Double = Point3F.Distance(c, s)
                    Dim k As Double = (r - Math.Sign(b) * distance) / r
                    If k * r <= tolerance Then Continue For
                    s = New Point3F(c.X + (s.X - c.X) * k, c.Y + (s.Y - c.Y) * k, s.Z)
                    e = New Point3F(c.X + (e.X - c.X) * k, c.Y + (e.Y - c.Y) * k, e.Z)
                End If
                If result.Points.Count > 0 AndAlso Point3F.Distance(lastEnd, s) > tolerance Then
                    Dim last As PolylineItem = result.Points(result.Points.Count - 1)
                    Dim t1 As Point3F = Tangent(last.Point, lastEnd, last.Bulge, 1)
                    Dim t2 As Point3F = Tangent(s, e, b, -1)
                    Dim turn As Double = t1.X * t2.Y - t1.Y * t2.X
                    If turn * distance > 0 Then
                        ' Cutting back an arc is not supported by this stand-in.
                        If last.Bulge <> 0 Or b <> 0 Then Throw New NotSupportedException("cut of an arc")
                        Dim u As Double = ((s.X - last.Point.X) * t2.Y - (s.Y - last.Point.Y) * t2.X) / turn
                        s = New Point3F(last.Point.X + t1.X * u, last.Point.Y + t1.Y * u, s.Z)
                        If u <= 0 Or (e.X - s.X) * t2.X + (e.Y - s.Y) * t2.Y <= 0 Then
                            Throw New ArgumentException("offset too big for the segments")
                        End If
                    Else
                        result.Add(lastEnd, Math.Tan(Math.Atan2(turn, t1.X * t2.X + t1.Y * t2.Y) / 4))
                    End If
                End If
                result.Add(s, b)
                lastEnd = e
            Next
            result.Add(lastEnd, 0)
            Return {result}
        End Function

        ''' <summary>
        ''' Joins the polylines end to start into one; a start within the tolerance of the previous
        ''' end is taken as the same point.
        ''' </summary>
        Public Shared Function JoinPolylines(ByVal polylines As Polyline(), ByVal tolerance As Double) As Polyline
            Dim joined As New Polyline
            For Each pl As Polyline In polylines
                For Each item As PolylineItem In pl.Points
                    Dim n As Integer = joined.Points.Count
                    If n > 0 AndAlso item Is pl.Points(0) AndAlso Point3F.Distance(joined.Points(n - 1).Point, item.Point) <= tolerance Then
                        joined.Points(n - 1).Bulge = item.Bulge
                    Else
                        joined.Add(item.Point, item.Bulge)
                    End If
                Next
            Next
            Return joined
        End Function

        ''' <summary>Centre of the arc from s to e with the bulge b (not 0).</summary>
        Friend Shared Function Centre(ByVal s As Point3F, ByVal e As Point3F, ByVal b As Double) As Point3F
            Dim h As Double = (1 - b * b) / (4 * b)
            Return New Point3F((s.X + e.X) / 2 - (e.Y - s.Y) * h, (s.Y + e.Y) / 2 + (e.X - s.X) * h, s.Z)
        End Function

        ''' <summary>Direction at the start (side -1) or end (side 1) of the segment from s to e.</summary>
        Private Shared Function Tangent(ByVal s As Point3F, ByVal e As Point3F, ByVal b As Double, ByVal side As Integer) As Point3F
            Dim a As Double = 2 * Math.Atan(b) * side
            Dim dx As Double = e.X - s.X, dy As Double = e.Y - s.Y
            Return New Point3F(dx * Math.Cos(a) - dy * Math.Sin(a), dx * Math.Sin(a) + dy * Math.Cos(a), 0)
        End Function
    End Class

    Public Class PolyRectangle
        Inherits Polyline
    End Class

    Public Class CADFile
        Public ReadOnly Entities As New List(Of Entity)
        Public Modified As Boolean
    End Class

    ''' <summary>
    ''' Takes the clicks in the view: the view sets CurrentPoint and raises OnReturnOK; ReturnCancel
    ''' leaves the edit mode and raises OnReturnCancel.
    ''' </summary>
    Public Class PointSelectEditMode
        Private ReadOnly view As CamBamView
        Public DefaultValue As Object
        Public Prompt As String
        Public CurrentPoint As Point3F
        Public Event OnReturnOK As EventHandler
        Public Event OnReturnCancel As EventHandler

        Public Sub New(ByVal view As CamBamView)
            Me.view = view
        End Sub

        ' Every click is taken while the mode is set, so there is nothing to re-arm.
        Public Sub Repeat()
        End Sub

        Public Sub ReturnCancel()
            view.SetEditMode(Nothing)
            view.RepaintEditMode()
            RaiseEvent OnReturnCancel(Me, EventArgs.Empty)
        End Sub

        Friend Sub ReturnOK(ByVal point As Point3F)
            CurrentPoint = point
            RaiseEvent OnReturnOK(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
