' Stand-in for the CAD host's application and user interface, not the host itself: a main window
' with a Plugins menu and a drawing view, doing only what the plug-in and its example need.

Public Class ThisApplication
    Public Shared TopWindow As Form

    Public Shared Sub AddLogMessage(ByVal message As String)
        Console.WriteLine(message)
    End Sub

    Public Shared Sub AddLogMessage(ByVal level As Integer, ByVal message As String)
        Console.WriteLine(message)
    End Sub
End Class

Namespace Util
    Public Class TextTranslation
        ' The host's texts are English.
        Public Shared Function Translate(ByVal text As String) As String
            Return text
        End Function
    End Class
End Namespace

Namespace UI
    Public Class CamBamUI
        Public Shared MainUI As CamBamUI
        Public ActiveView As New CamBamView
        Public UndoBuffer As New UndoBuffer
        Public Menus As New Menus

        ''' <summary>Makes the main window: the menu strip with the Plugins menu, and the view.</summary>
        Public Sub New()
            Dim window As New Form With {.Text = "CAD host (stand-in)", .ClientSize = New Size(640, 480)}
            Dim strip As New MenuStrip
            strip.Items.Add(Menus.mnuPlugins)
            ActiveView.Dock = DockStyle.Fill
            window.Controls.Add(ActiveView)
            window.Controls.Add(strip)
            window.MainMenuStrip = strip
            ' Closing the main window closes the windows it owns first, and ends the program even
            ' from inside a tool's loop of DoEvents.
            AddHandler window.FormClosing, Sub() Array.ForEach(window.OwnedForms, Sub(f) f.Close())
            AddHandler window.FormClosed, Sub() Application.Exit()
            ThisApplication.TopWindow = window
            MainUI = Me
        End Sub
    End Class

    Public Class Menus
        Public mnuPlugins As New ToolStripMenuItem("Plugins")
    End Class

    ''' <summary>
    ''' The drawing view: 10 px a drawing unit, y up, the drawing's origin 20 px right of and above
    ''' the view's bottom-left corner.
    ''' </summary>
    Public Class CamBamView
        Inherits Control

        Public CADFile As New CADFile
        Public ReadOnly Selection As New List(Of Entity)
        Private editMode As PointSelectEditMode

        Public Sub New()
            BackColor = Color.White
            DoubleBuffered = True
            SetStyle(ControlStyles.Selectable, True)
        End Sub

        Public ReadOnly Property SelectedEntities As Entity()
            Get
                Return Selection.ToArray()
            End Get
        End Property

        Public Function IsSelected(ByVal e As Entity) As Boolean
            Return Selection.Contains(e)
        End Function

        ''' <summary>Adds the entity to the selection; one no longer in the drawing can't be selected.</summary>
        Public Overloads Sub [Select](ByVal e As Entity)
            If Not CADFile.Entities.Contains(e) Then Throw New ArgumentException("not in the drawing")
            Selection.Add(e)
            Invalidate()
        End Sub

        Public Sub SetEditMode(ByVal mode As PointSelectEditMode)
            editMode = mode
        End Sub

        Public Sub RepaintEditMode()
            Invalidate()
        End Sub

        Public Sub UpdateViewport()
            Invalidate()
        End Sub

        Public Function ScreenToDrawing(ByVal pt As PointF) As Point3F
            Return New Point3F((pt.X - 20) / 10, (Height - 20 - pt.Y) / 10, 0)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            For Each pl As Polyline In CADFile.Entities
                Dim pts As New List(Of PointF)
                For i As Integer = 0 To pl.NumSegments - 1
                    Dim s As Point3F = pl.Points(i).Point, b As Double = pl.Points(i).Bulge
                    Dim en As Point3F = pl.Points((i + 1) Mod pl.Points.Count).Point
                    Dim c As Point3F = If(b = 0, s, Polyline.Centre(s, en, b))
                    ' An arc is drawn as 16 short lines, turning about its centre.
                    For k As Double = 0 To 1 Step 1 / 16
                        Dim a As Double = 4 * Math.Atan(b) * k
                        Dim x As Double = If(b = 0, s.X + (en.X - s.X) * k, c.X + (s.X - c.X) * Math.Cos(a) - (s.Y - c.Y) * Math.Sin(a))
                        Dim y As Double = If(b = 0, s.Y + (en.Y - s.Y) * k, c.Y + (s.X - c.X) * Math.Sin(a) + (s.Y - c.Y) * Math.Cos(a))
                        pts.Add(New PointF(CSng(20 + x * 10), CSng(Height - 20 - y * 10)))
                    Next
                Next
                If pts.Count > 1 Then e.Graphics.DrawLines(If(IsSelected(pl), Pens.Red, Pens.Black), pts.ToArray())
            Next
            If editMode IsNot Nothing Then e.Graphics.DrawString(editMode.Prompt, Font, Brushes.Blue, 4, 4)
        End Sub

        ''' <summary>
        ''' A left click goes to the edit mode; with none, it selects the polyline with a node within
        ''' 5 px, and only that one.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Focus()
            If e.Button <> MouseButtons.Left Then Return
            Dim pt As Point3F = ScreenToDrawing(e.Location)
            If editMode IsNot Nothing Then
                editMode.ReturnOK(pt)
                Return
            End If
            Selection.Clear()
            For Each pl As Polyline In CADFile.Entities
                If pl.Points.Exists(Function(item) Point3F.Distance(item.Point, pt) <= 0.5) Then
                    Selection.Add(pl)
                    Exit For
                End If
            Next
            Invalidate()
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Escape AndAlso editMode IsNot Nothing Then editMode.ReturnCancel()
        End Sub
    End Class

    Public Class UndoBuffer
        ''' <summary>Each undo point's name with copies of the polylines added to it, newest last.</summary>
        Public ReadOnly UndoPoints As New List(Of KeyValuePair(Of String, List(Of Polyline)))

        Public Sub AddUndoPoint(ByVal name As String)
            UndoPoints.Add(New KeyValuePair(Of String, List(Of Polyline))(name, New List(Of Polyline)))
        End Sub

        Public Sub Add(ByVal e As Entity)
            Dim copy As New Polyline With {.Closed = CType(e, Polyline).Closed}
            For Each item As PolylineItem In CType(e, Polyline).Points
                copy.Add(item.Point, item.Bulge)
            Next
            UndoPoints(UndoPoints.Count - 1).Value.Add(copy)
        End Sub
    End Class
End Namespace
