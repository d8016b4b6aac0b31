Imports System.Windows.Forms
Imports CamBam
Imports CamBam.CAD
Imports CamBam.UI
Imports Example
Imports Radius_Plugin
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every test body runs through OnHost on the host's one thread, and parallel runs are off because
''' all tests share that window, its drawing and the plug-in's shared fields.
''' </summary>
Public Class PluginTests
    ''' <summary>
    ''' The message that Refusal reads from the box shown when the selection is not exactly one
    ''' polyline other than a rectangle.
    ''' </summary>
    Const Refused As String = "You must select a polyline and only one"

    <Fact>
    Sub LoadingAddsThePluginsMenuEntry()
        OnHost(Sub() Assert.Equal("Fillet-Chamfer", CamBamUI.MainUI.Menus.mnuPlugins.DropDownItems(0).Text))
    End Sub

    <Fact>
    Sub StartOpensTheOwnedToolWindowAndASecondStartKeepsItsPolyline()
        OnHost(Sub()
            Dim owner As Form = Nothing, again As String = "none"
            UseTool(Sub()
                owner = Tool().Owner
                View.Selection.Clear()
                Program.Load("20,0 30,0 30,10")
                ' Picking the menu again while the tool runs shows no box, so Refusal returns
                ' Nothing.
                again = Refusal()
                ' A click on the second polyline's corner must leave it unchanged, since the
                ' running tool works only on the polyline it started with.
                ClickAt(30, 0)
                PressEsc()
            End Sub, "0,0 10,0 10,10")
            Assert.Same(ThisApplication.TopWindow, owner)
            Assert.StartsWith("Click the nodes", RadiusPlugin.em.Prompt)
            Assert.Null(again)
            Assert.Equal("open 20,0,0 30,0,0 30,10,0", Program.Describe(View.CADFile.Entities(1)))
            Assert.Null(Tool())
        End Sub)
    End Sub

    <Fact>
    Sub StartRefusesNoSelectionSeveralPolylinesAndARectangle()
        OnHost(Sub()
            ' An empty drawing, two selected polylines and one rectangle each get the refusal.
            For Each drawing As String() In New String()() {New String() {}, New String() {"0,0 10,0 10,10", "20,0 30,0"}, New String() {"rect 0,0 10,0 10,10 0,10"}}
                Draw(drawing)
                Assert.Equal(Refused, Refusal())
            Next
        End Sub)
    End Sub

    <Fact>
    Sub ClickFilletsTheCornerWithAnUndoPoint()
        OnHost(Sub()
            Dim undo As List(Of KeyValuePair(Of String, List(Of Polyline))) = CamBamUI.MainUI.UndoBuffer.UndoPoints
            Dim before As Integer = undo.Count
            ' The corner at 10,0 is cut 2 back along each side, to 8,0 and 10,2, and the 90 degree
            ' left turn gives the bulge tan(90/4) = 0.4142.
            Assert.Equal("open 0,0,0 8,0,0.4142 10,2,0 10,10,0", Corners("0,0 10,0 10,10", 2, "Button_radius", 10, 0))
            Assert.Equal(before + 1, undo.Count)
            Assert.Equal("RadiusPlugin", undo.Last().Key)
            ' The undo point holds a copy of the polyline as it was before the fillet.
            Assert.Equal("open 0,0,0 10,0,0 10,10,0", Program.Describe(undo.Last().Value.Single()))
            Assert.True(View.CADFile.Modified)
        End Sub)
    End Sub

    <Fact>
    Sub ChamferButtonCutsStraightAndRadiusButtonGoesBackToArcs()
        OnHost(Sub()
            ' Chamfer cuts at the same points with bulge 0, which makes a straight segment.
            Assert.Equal("open 0,0,0 8,0,0 10,2,0 10,10,0", Corners("0,0 10,0 10,10", 2, "Button_chamfer", 10, 0))
            Assert.Equal("open 0,0,0 8,0,0.4142 10,2,0 10,10,0", Corners("0,0 10,0 10,10", 2, "Button_radius", 10, 0))
        End Sub)
    End Sub

    <Fact>
    Sub NegativeSizeFlipsTheArc()
        ' A negative size keeps the cut points but makes the arc clockwise, with bulge -0.4142.
        OnHost(Sub() Assert.Equal("open 0,0,0 8,0,-0.4142 10,2,0 10,10,0", Corners("0,0 10,0 10,10", -2, "Button_radius", 10, 0)))
    End Sub

    <Fact>
    Sub ClosedPolylineWrapsRoundAtItsFirstAndLastNodes()
        ' The clicks hit the first node 0,0 and then 10,10, and after the first node's fillet the
        ' list starts at the former last node 0,10.
        OnHost(Sub() Assert.Equal("closed 0,10,0 0,2,0.4142 2,0,0 10,0,0 10,8,0.4142 8,10,0",
                                  Corners("closed 0,0 10,0 10,10 0,10", 2, "Button_radius", 0, 0, 10, 10)))
    End Sub

    <Fact>
    Sub EndNodeFarClickAndTooBigSizeChangeNothing()
        OnHost(Sub()
            Dim before As Integer = CamBamUI.MainUI.UndoBuffer.UndoPoints.Count
            ' An end node, a click away from any node, and a corner whose next side (1 long) is
            ' shorter than the size of 2 each leave the polyline, the undo buffer and Modified
            ' unchanged.
            Assert.Equal("open 0,0,0 10,0,0 10,1,0", Corners("0,0 10,0 10,1", 2, "Button_radius", 0, 0, 5, 5, 10, 0))
            Assert.Equal(before, CamBamUI.MainUI.UndoBuffer.UndoPoints.Count)
            Assert.False(View.CADFile.Modified)
        End Sub)
    End Sub

    <Fact>
    Sub SizeFieldRulesAndModeAreKeptForTheNextLaunch()
        OnHost(Sub()
            Dim zero, kept As Decimal, flipped As Boolean, size As Double
            UseTool(Sub()
                SetSize(0)
                zero = SizeField().Value
                SetSize(-2.5D)
                flipped = RadiusPlugin.invert_radius
                size = RadiusPlugin.radius
                CType(Tool().Controls("Button_chamfer"), Button).PerformClick()
                PressEsc()
            End Sub, "0,0 10,0 10,10")
            UseTool(Sub()
                kept = SizeField().Value
                PressEsc()
            End Sub, "0,0 10,0 10,10")
            ' A size of 0 is raised to 0.001, while -2.5 sets the flip flag and a radius of 2.5,
            ' and both the field and the chamfer mode carry into the next launch.
            Assert.Equal(0.001D, zero)
            Assert.True(flipped)
            Assert.Equal(2.5, size)
            Assert.Equal(-2.5D, kept)
            Assert.False(RadiusPlugin.rad_chamf)
        End Sub)
    End Sub

    <Fact>
    Sub EscClosingTheToolWindowAndADeletedPolylineEachEndTheTool()
        OnHost(Sub()
            Dim deleted As Action = Sub()
                                        Draw()
                                        ClickAt(0, 0)
                                    End Sub
            ' Pressing Esc, closing the tool window, and clicking after the drawing was emptied
            ' each end the tool.
            For Each finish As Action In {New Action(AddressOf PressEsc), Sub() Tool().Close(), deleted}
                Dim pl As Polyline = UseTool(Sub()
                    SetSize(2)
                    finish()
                End Sub, "closed 0,0 10,0 10,10")
                Assert.Null(Tool())
                ' With the tool ended, a click on the corner while size 2 is set must not fillet
                ' it.
                ClickAt(10, 0)
                Assert.Equal("closed 0,0,0 10,0,0 10,10,0", Program.Describe(pl))
            Next
        End Sub)
    End Sub
End Class
