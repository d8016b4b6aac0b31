Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports CamBam
Imports CamBam.CAD
Imports CamBam.UI
Imports Example

''' <summary>
''' The example's host, started once: its windows live on one thread, where every test's steps run.
''' </summary>
Module Host
    Private ReadOnly work As New BlockingCollection(Of Action)

    Sub New()
        Dim t As New Thread(Sub()
            Program.Start({})
            ThisApplication.TopWindow.Show()
            For Each steps As Action In work.GetConsumingEnumerable()
                steps()
            Next
        End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    Sub OnHost(ByVal steps As Action)
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim
            work.Add(Sub()
                Try
                    steps()
                Catch ex As Exception
                    failure = ex
                End Try
                done.Set()
            End Sub)
            If Not done.Wait(30000) Then Throw New TimeoutException("the tool did not end")
        End Using
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ReadOnly Property View As CamBamView
        Get
            Return CamBamUI.MainUI.ActiveView
        End Get
    End Property

    ''' <summary>Puts the polylines alone in the drawing, selected.</summary>
    Sub Draw(ByVal ParamArray drawing As String())
        View.CADFile.Entities.Clear()
        View.CADFile.Modified = False
        View.Selection.Clear()
        Program.Load(drawing)
    End Sub

    ''' <summary>
    ''' With the polylines drawn, picks Plugins > Fillet-Chamfer; the steps run while the tool waits
    ''' for clicks, and end it. Returns the first polyline.
    ''' </summary>
    Function UseTool(ByVal steps As Action, ByVal ParamArray drawing As String()) As Polyline
        Draw(drawing)
        Dim first As Polyline = View.CADFile.Entities.Cast(Of Polyline).FirstOrDefault()
        Dim failure As Exception = Nothing
        ThisApplication.TopWindow.BeginInvoke(New Action(Sub()
            Try
                steps()
            Catch ex As Exception
                failure = ex
                PressEsc()
            End Try
        End Sub))
        CamBamUI.MainUI.Menus.mnuPlugins.DropDownItems(0).PerformClick()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Return first
    End Function

    ''' <summary>
    ''' Sets the size and presses the mode's button in the tool window, clicks the points (x, y
    ''' pairs), presses Esc; returns the polyline as the example prints it.
    ''' </summary>
    Function Corners(ByVal drawing As String, ByVal size As Decimal, ByVal button As String, ByVal ParamArray xy As Double()) As String
        Return Program.Describe(UseTool(Sub()
            SetSize(size)
            CType(Tool().Controls(button), Button).PerformClick()
            For i As Integer = 0 To xy.Length - 1 Step 2
                ClickAt(xy(i), xy(i + 1))
            Next
            PressEsc()
        End Sub, drawing))
    End Function

    ''' <summary>The open tool window, or Nothing.</summary>
    Function Tool() As Form
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "Radius Plugin")
    End Function

    Function SizeField() As NumericUpDown
        Return CType(Tool().Controls("NumericUpDown1"), NumericUpDown)
    End Function

    Sub SetSize(ByVal size As Decimal)
        SizeField().Value = size
    End Sub

    ''' <summary>A left click in the view at a drawing point (10 px a unit, y up, origin 20 px in).</summary>
    Sub ClickAt(ByVal x As Double, ByVal y As Double)
        Raise("OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, CInt(20 + x * 10), CInt(View.Height - 20 - y * 10), 0))
    End Sub

    Sub PressEsc()
        Raise("OnKeyDown", New KeyEventArgs(Keys.Escape))
    End Sub

    Private Sub Raise(ByVal handler As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(View, {e})
    End Sub

    ''' <summary>Picks the menu entry and returns the message shown, after closing its box; Nothing if none shows.</summary>
    Function Refusal() As String
        Dim message As String = Nothing
        ThisApplication.TopWindow.BeginInvoke(New Action(Sub()
            Dim box As Form = Application.OpenForms.Cast(Of Form).Last()
            Dim text As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text Is Nothing Then Return
            box.Close()
            box.BeginInvoke(New Action(Sub() Return)) ' wakes its loop
            message = CStr(text.GetValue(box))
        End Sub))
        CamBamUI.MainUI.Menus.mnuPlugins.DropDownItems(0).PerformClick()
        Return message
    End Function
End Module
