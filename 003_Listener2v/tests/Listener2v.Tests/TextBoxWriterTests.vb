Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Console text shows in a TextBox through utils.TextBoxWriter (needs an X display). It runs alone:
''' Console.Out is shared by the whole test process.
''' </summary>
<CollectionDefinition("Console", DisableParallelization:=True), Collection("Console")>
Public Class TextBoxWriterTests

    <Fact>
    Public Sub ShowsTextWrittenOnTheUiThreadAndFromAnother()
        Dim before = Console.Out
        Using form As New Form(), box As New TextBox With {.Multiline = True}
            form.Controls.Add(box)
            form.Show()
            Console.SetOut(New utils.TextBoxWriter(box))
            Try
                Console.WriteLine("ui")
                Dim worker As New Thread(Sub() Console.Write("worker"))
                worker.Start()
                worker.Join()
                Dim deadline = Date.Now.AddSeconds(10)
                Do Until box.Text.EndsWith("worker") OrElse Date.Now > deadline
                    Application.DoEvents()
                Loop
            Finally
                Console.SetOut(before)
            End Try
            Assert.Equal("ui" & Environment.NewLine & "worker", box.Text)
        End Using
    End Sub
End Class
