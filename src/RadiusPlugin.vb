' Adds a Fillet-Chamfer menu entry that, on a single selected polyline, lets the user click
' vertices and replaces each clicked corner with an arc or a straight chamfer. The menu handler
' stores the selected polyline in the shared field p, then blocks in a DoEvents loop while the
' point-select edit mode repeats. Each accepted click flows through NearestNode, Extract2seg,
' MakeRadius (with ReplacePoly), InsertRadiusPoly and FinalizePoly. The radius, mode and inversion
' flags are shared fields written by the companion form. The loop ends when quit is set, either by
' Esc or by closing that form.
Imports CamBam.CAD
Imports CamBam.UI
Imports CamBam.Geom
Imports System.Windows.Forms
Imports CamBam

Public Class RadiusPlugin

    ''' <summary>
    ''' Polled by the loop in ClicAPoint; set to True by the cancel handler and by the form's close
    ''' handler.
    ''' </summary>
    Public Shared quit As Boolean 'stop EditMode

    ''' <summary>
    ''' The polyline being edited; set by AssertOnePolySelected, then read and rewritten in place by
    ''' each step of the click handling.
    ''' </summary>
    Shared p As Polyline
    ''' <summary>
    ''' Created once, bound to the view that is active when the class is first used, and reused
    ''' across launches; its handlers are attached per launch and removed when the loop ends.
    ''' </summary>
    Public Shared em As New CamBam.CAD.PointSelectEditMode(CamBamUI.MainUI.ActiveView) 'object managing the click on the canvas
    ''' <summary>
    ''' Needed because DoEvents inside the loop lets the menu click fire again while a session is
    ''' still running.
    ''' </summary>
    Shared running As Boolean = False 'to assert if the plugin is already launched
    Public Shared radius As Double 'the radius to apply
    Public Shared last_radius As Double = 1 'the last radius used to populate the field when relaunching the plugin 
    Public Shared rad_chamf As Boolean = True 'if True create radius, if false create chamf
    Public Shared invert_radius As Boolean = False
    ''' <summary>
    ''' The menu entry is registered only when the platform reports Unix; on any other platform a
    ''' message is logged and nothing is added.
    ''' </summary>
    Public Shared Sub InitPlugin(ByRef ui As CamBam.UI.CamBamUI)

        If My.Computer.Info.OSPlatform <> "Unix" Then
            ThisApplication.AddLogMessage("The installed version of Fillet/chamfer plugin is for Linux, please use the Windows version")
            Exit Sub
        End If
        Dim m As ToolStripMenuItem = New ToolStripMenuItem
        m.Text = "Fillet-Chamfer"
        AddHandler m.Click, AddressOf plugin_clicked
        ui.Menus.mnuPlugins.DropDownItems.Add(m)
    End Sub

    ''' <summary>
    ''' Runs the whole session synchronously: the form is shown, ClicAPoint blocks until quit, then
    ''' the form is closed and running is cleared. A click made while a session runs does nothing,
    ''' not even the message.
    ''' </summary>
    Private Shared Sub plugin_clicked(ByVal sender As Object, ByVal e As EventArgs)


        If Not running AndAlso AssertOnePolySelected() Then
            running = True
            Dim main As New RadiusPluginMain
            ThisApplication.TopWindow.AddOwnedForm(main)
            main.Show()
            main.Activate()
            ClicAPoint()
            main.Close()
            running = False
        ElseIf Not running Then
            MsgBox(Util.TextTranslation.Translate("You must select a polyline and only one"))
        End If
    End Sub

    ''' <summary>
    ''' Handlers are added before the edit mode is set and removed after the loop, so repeated
    ''' launches do not stack handlers.
    ''' </summary>
    Private Shared Sub ClicAPoint()

        quit = False
        em.DefaultValue = VariantType.Null
        em.Prompt = Util.TextTranslation.Translate("Click the nodes to fillet/chamfer, use a negative value to invert the fillet ; Esc to exit")
        AddHandler em.OnReturnOK, AddressOf PointSelect_OnReturnOK
        AddHandler em.OnReturnCancel, AddressOf PointSelect_OnReturnCancel
        CamBamUI.MainUI.ActiveView.SetEditMode(em)
        CamBamUI.MainUI.ActiveView.RepaintEditMode()
        ' Each pass re-arms the edit mode so another point can be clicked. DoEvents lets clicks,
        ' key presses and the form's events run; without it quit could never change.
        Do
            em.Repeat()
            CamBamUI.MainUI.ActiveView.SetEditMode(em)
            System.Windows.Forms.Application.DoEvents()
        Loop Until quit
        RemoveHandler em.OnReturnOK, AddressOf PointSelect_OnReturnOK
        RemoveHandler em.OnReturnCancel, AddressOf PointSelect_OnReturnCancel
    End Sub

    ''' <summary>
    ''' The chain stops silently at the first step that fails. The undo point is recorded with p
    ''' before FinalizePoly rewrites its points.
    ''' </summary>
    Private Shared Sub PointSelect_OnReturnOK(ByVal sender As Object, ByVal e As EventArgs)


        Dim pradius As New CamBam.CAD.Polyline
        Dim p2seg As New CamBam.CAD.Polyline
        Dim clicked As New Point3F
        Dim n As Integer

        clicked.X = em.CurrentPoint.X
        clicked.Y = em.CurrentPoint.Y
        n = NearestNode(clicked)
        If n >= 0 Then
            If Extract2seg(p2seg, n) = True Then
                If MakeRadius(p2seg, radius, rad_chamf) = True Then
                    ' Here p2seg, the rounded piece, is the source and pradius is the destination.
                    If InsertRadiusPoly(p2seg, pradius, n) = True Then

                        CamBamUI.MainUI.ActiveView.CADFile.Modified = True
                        CamBamUI.MainUI.UndoBuffer.AddUndoPoint("RadiusPlugin")
                        CamBamUI.MainUI.UndoBuffer.Add(p)
                        FinalizePoly(pradius)
                    End If

                End If
            End If
        End If

    End Sub

    Private Shared Sub PointSelect_OnReturnCancel(ByVal sender As Object, ByVal e As EventArgs)
        quit = True

    End Sub

    ''' <summary>
    ''' Returns the index of the first vertex in point order that lies within the tolerance of the
    ''' click, which is not necessarily the closest vertex, or -1 if none does. Reselecting p also
    ''' detects a polyline that no longer exists: the exception cancels the edit mode.
    ''' </summary>
    Private Shared Function NearestNode(ByVal clicked As Point3F) As Integer

        Try
            If CamBamUI.MainUI.ActiveView.IsSelected(p) = False Then
                CamBamUI.MainUI.ActiveView.Select(p)
            End If
        Catch ex As Exception
            ThisApplication.AddLogMessage(4, "Polyline not found, maybe deleted ?")
            em.ReturnCancel()
            Return -1
        End Try
        Dim pt1 As New PointF(0.0F, 0.0F)
        Dim pt2 As New PointF(5.0F, 0.0F)
        ' The tolerance is the drawing-space length of 5 screen pixels, so it shrinks as the view
        ' zooms in.
        Dim limit As Double = Point3F.Distance(CamBamUI.MainUI.ActiveView.ScreenToDrawing(pt1), CamBamUI.MainUI.ActiveView.ScreenToDrawing(pt2))
        Dim n As Integer
        For n = 0 To p.Points.Count - 1
            If Point3F.Distance(clicked, p.Points(n).Point) <= limit Then
                Return n
            End If
        Next
        Return -1
    End Function

    Private Shared Function AssertOnePolySelected() As Boolean ' to assert that a polyline is selected
        If CamBamUI.MainUI.ActiveView.SelectedEntities.Length = 1 Then
            Dim e As Entity = CamBamUI.MainUI.ActiveView.Selection(0)
            ' Rectangles are polylines too, but they are refused.
            If TypeOf e Is CamBam.CAD.Polyline And Not (TypeOf e Is CamBam.CAD.PolyRectangle) Then
                p = CType(e, Polyline)
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Fills seg with the vertex before the node, the node itself and the vertex after, keeping
    ''' their bulges. A polyline with fewer than 3 points fails. On an open polyline the two end
    ''' vertices have no corner and fail. On a closed one the indices wrap: with 5 points, node 0
    ''' takes points 4, 0, 1.
    ''' </summary>
    Private Shared Function Extract2seg(ByVal seg As CamBam.CAD.Polyline, ByVal node As Integer) As Boolean
        If p.Points.Count <= 2 Then
            Return False
        End If
        If p.Closed = False Then
            If node = 0 Then
                Return False
            End If
            If node >= p.Points.Count - 1 Then
                Return False
            End If
            seg.Add(p.Points(node - 1).Point, p.Points(node - 1).Bulge)
            seg.Add(p.Points(node).Point, p.Points(node).Bulge)
            seg.Add(p.Points(node + 1).Point, p.Points(node + 1).Bulge)
            Return True
        End If

        If node > p.Points.Count - 1 Then
            Return False
        End If
        If node = 0 Then
            seg.Add(p.Points(p.Points.Count - 1).Point, p.Points(p.Points.Count - 1).Bulge)
            seg.Add(p.Points(node).Point, p.Points(node).Bulge)
            seg.Add(p.Points(node + 1).Point, p.Points(node + 1).Bulge)
            Return True
        End If
        If node = p.Points.Count - 1 Then
            seg.Add(p.Points(node - 1).Point, p.Points(node - 1).Bulge)
            seg.Add(p.Points(node).Point, p.Points(node).Bulge)
            seg.Add(p.Points(0).Point, p.Points(0).Bulge)
            Return True

        End If

        seg.Add(p.Points(node - 1).Point, p.Points(node - 1).Bulge)
        seg.Add(p.Points(node).Point, p.Points(node).Bulge)
        seg.Add(p.Points(node + 1).Point, p.Points(node + 1).Bulge)
        Return True
    End Function

    ''' <summary>
    ''' Rounds the corner by offsetting the two segments by r and then back by -r, joining the
    ''' pieces at a 0.0001 tolerance; success means three segments (line, arc, line). The sign order
    ''' decides which side is offset first, so the opposite order is tried when the first does not
    ''' give three segments. If both fail or either throws, it returns False and p2seg is left
    ''' unchanged.
    ''' </summary>
    Private Shared Function MakeRadius(ByVal p2seg As CamBam.CAD.Polyline, ByVal r As Double, ByVal mode As Boolean) As Boolean
        If p2seg.NumSegments <> 2 Then
            Return False
        End If

        Dim pradius As CamBam.CAD.Polyline
        Try
            pradius = CamBam.CAD.Polyline.JoinPolylines(p2seg.CreateOffsetPolyline(r, 0.0001), 0.0001)
            pradius = CamBam.CAD.Polyline.JoinPolylines(pradius.CreateOffsetPolyline(-r, 0.0001), 0.0001)
        Catch ex As Exception
            Return False
        End Try


        If pradius.NumSegments = 3 Then


            ReplacePoly(p2seg, pradius, mode)
            Return True
        End If
        Try
            pradius = CamBam.CAD.Polyline.JoinPolylines(p2seg.CreateOffsetPolyline(-r, 0.0001), 0.0001)
            pradius = CamBam.CAD.Polyline.JoinPolylines(pradius.CreateOffsetPolyline(r, 0.0001), 0.0001)
        Catch ex As Exception
            Return False
        End Try

        If pradius.NumSegments = 3 Then
            ReplacePoly(p2seg, pradius, mode)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Index 1 starts the middle segment, the arc, so only its bulge changes. A zero bulge makes it
    ''' a straight chamfer between the same end points. A negated bulge, used when invert_radius is
    ''' set, bends the arc the other way.
    ''' </summary>
    Private Shared Sub ReplacePoly(ByVal p1 As CamBam.CAD.Polyline, ByVal p2 As CamBam.CAD.Polyline, ByVal mode As Boolean)
        p1.Points.Clear()
        For c As Integer = 0 To p2.Points.Count - 1
            If c = 1 Then
                If mode = False Then
                    p1.Add(p2.Points(c).Point, 0)
                Else
                    If invert_radius = True Then
                        p1.Add(p2.Points(c).Point, -p2.Points(c).Bulge)
                    Else
                        p1.Add(p2.Points(c).Point, p2.Points(c).Bulge)
                    End If

                End If
            Else
                p1.Add(p2.Points(c).Point, p2.Points(c).Bulge)
            End If
        Next
        p1.Update()
    End Sub

    ''' <summary>
    ''' Builds p2 from p's vertices with the corner replaced by the piece's first three points; the
    ''' piece's fourth point is not copied, and the original sequence resumes at node+1. Example: an
    ''' open 5-point polyline with node 2 gives p0, piece points 0..2, p3, p4, which is 6 points.
    ''' </summary>
    Private Shared Function InsertRadiusPoly(ByVal pradius As CamBam.CAD.Polyline, ByVal p2 As CamBam.CAD.Polyline, ByVal node As Integer)
        Dim c As Integer = 0
        p2.Closed = p.Closed
        Select Case node

            ' Reached only for closed polylines. The piece starts at p's last vertex, so the new
            ' polyline begins there and that vertex is not copied again (the loop stops at
            ' Count-2).
            Case 0
                For c = 0 To 2
                    p2.Add(pradius.Points(c).Point, pradius.Points(c).Bulge)


                Next

                For c = node + 1 To p.Points.Count - 2
                    p2.Add(p.Points(c).Point, p.Points(c).Bulge)

                Next

                Return True
            ' The piece's first point stands for p0, so copying resumes at index 2.
            Case 1
                For c = 0 To 2
                    p2.Add(pradius.Points(c).Point, pradius.Points(c).Bulge)


                Next

                For c = node + 1 To p.Points.Count - 1
                    p2.Add(p.Points(c).Point, p.Points(c).Bulge)

                Next

                Return True
            ' Reached only for closed polylines. The piece starts at index Count-2 and its fourth
            ' point is p0, which is already first in the list.
            Case p.Points.Count - 1
                For c = 0 To p.Points.Count - 3
                    p2.Add(p.Points(c).Point, p.Points(c).Bulge)

                Next

                For c = 0 To 2
                    p2.Add(pradius.Points(c).Point, pradius.Points(c).Bulge)

                Next

                Return True
            Case Else
                ' The loop stops at node-2 because the piece's first point stands for node-1.
                For c = 0 To node - 2
                    p2.Add(p.Points(c).Point, p.Points(c).Bulge)

                Next

                For c = 0 To 2
                    p2.Add(pradius.Points(c).Point, pradius.Points(c).Bulge)

                Next

                For c = node + 1 To p.Points.Count - 1
                    p2.Add(p.Points(c).Point, p.Points(c).Bulge)

                Next

                Return True
        End Select
    End Function

    ''' <summary>
    ''' Rewrites p in place rather than adding a new entity, so the drawing keeps the same object;
    ''' Closed is not changed here.
    ''' </summary>
    Private Shared Sub FinalizePoly(ByVal p2 As CamBam.CAD.Polyline)

        p.Points.Clear()
        For c As Integer = 0 To p2.Points.Count - 1
            p.Add(p2.Points(c).Point, p2.Points(c).Bulge)
        Next
        p.Update()

        CamBamUI.MainUI.ActiveView.UpdateViewport()

    End Sub
End Class
