Imports System.Windows.Forms
Imports CamBam
Imports CamBam.CAD
Imports CamBam.Geom
Imports CamBam.UI
Imports Radius_Plugin

''' <summary>
''' Plays the CAD host's part: makes the host's window with the given polylines selected, loads the
''' plug-in, runs the window, then prints the drawing as the host would save it.
''' </summary>
Public Module Program

    Sub Main(ByVal args As String())
        Start(args)
        Application.Run(ThisApplication.TopWindow)
        For Each pl As Polyline In CamBamUI.MainUI.ActiveView.CADFile.Entities
            Console.WriteLine(Describe(pl))
        Next
    End Sub

    ''' <summary>"open" or "closed", then each point as x,y,bulge.</summary>
    Public Function Describe(ByVal pl As Polyline) As String
        Dim text As String = If(pl.Closed, "closed", "open")
        For Each item As PolylineItem In pl.Points
            text &= FormattableString.Invariant($" {item.Point.X:0.####},{item.Point.Y:0.####},{item.Bulge:0.####}")
        Next
        Return text
    End Function

    Public Sub Start(ByVal args As String())
        RadiusPlugin.InitPlugin(New CamBamUI)
        Load(args)
    End Sub

    ''' <summary>
    ''' Adds one selected polyline a text: points "x,y" separated by spaces, after "closed" for a
    ''' closed one or "rect" for a rectangle.
    ''' </summary>
    Public Sub Load(ByVal ParamArray polylines As String())
        For Each text As String In polylines
            Dim words As String() = text.Split(" "c)
            Dim pl As Polyline = If(words(0) = "rect", New PolyRectangle, New Polyline)
            pl.Closed = words(0) = "rect" Or words(0) = "closed"
            For Each word As String In words
                Dim xy As String() = word.Split(","c)
                If xy.Length = 2 Then pl.Add(New Point3F(Val(xy(0)), Val(xy(1)), 0), 0)
            Next
            CamBamUI.MainUI.ActiveView.CADFile.Entities.Add(pl)
            CamBamUI.MainUI.ActiveView.Select(pl)
        Next
    End Sub
End Module
