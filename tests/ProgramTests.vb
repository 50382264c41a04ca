<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' These tests run a real form and its message loop, and the assembly attribute makes them run one
''' at a time.
''' </summary>
Public Class ProgramTests

    <Fact>
    Public Sub StartOpensForm1AsMainFormAndEndsWhenItCloses()
        Dim opened As Form = Nothing
        Dim closeFirstForm As EventHandler =
            Sub(sender, e)
                ' The Nothing check makes the handler act only once: it closes the first open form
                ' so that the message loop started by the entry point can return.
                If opened Is Nothing AndAlso Application.OpenForms.Count > 0 Then
                    opened = Application.OpenForms(0)
                    opened.Close()
                End If
            End Sub
        AddHandler Application.Idle, closeFirstForm
        Try
            ' Invoke blocks until the main form closes, so the Idle handler has to be attached
            ' before this call.
            GetType(pro1.Form1).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}})
        Finally
            ' Removing the shared Idle handler in Finally keeps it from closing forms in later
            ' tests, even if Invoke throws.
            RemoveHandler Application.Idle, closeFirstForm
        End Try
        Assert.IsType(Of pro1.Form1)(opened)
    End Sub

    <Fact>
    Public Sub Button1DrawsTheMarginalRatesOverTheAxes()
        Using form As New pro1.Form1
            form.Show()
            ' DoEvents lets the form paint before the click and lets the drawing finish before the
            ' capture.
            Application.DoEvents()
            CType(form.Controls("Button1"), Button).PerformClick()
            Application.DoEvents()
            Dim box As Control = form.Controls("PictureBox1")
            Dim area As Rectangle = box.RectangleToScreen(box.ClientRectangle)
            Using shot As New Bitmap(area.Width, area.Height)
                Using g As Graphics = Graphics.FromImage(shot)
                    ' This copies what is on screen, so the box has to be visible and uncovered.
                    g.CopyFromScreen(area.Location, Point.Empty, area.Size)
                End Using
                Dim red As Integer
                For x As Integer = 0 To area.Width - 1
                    For y As Integer = 0 To area.Height - 1
                        Dim p As Color = shot.GetPixel(x, y)
                        ' A pixel counts as red when R is above 200 and G and B are below 60.
                        If p.R > 200 AndAlso p.G < 60 AndAlso p.B < 60 Then red += 1
                    Next
                Next
                Assert.True(red > 20, "red pixels: " & red)
                ' The axes: y = 100 across the box and x = 0 down it.
                Assert.Equal(Color.Black.ToArgb(), shot.GetPixel(area.Width \ 2, 100).ToArgb())
                Assert.Equal(Color.Black.ToArgb(), shot.GetPixel(0, 150).ToArgb())
            End Using
        End Using
    End Sub

End Class
