Imports System.Windows.Forms
Imports Xunit

' Form_Main keeps its settings file in the working folder, which the whole process shares.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs a test in a new temporary working folder and answers the dialogs and prompts that the form
''' opens, in order, by clicking the button with the given text, as a user would.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    Protected ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    ''' <summary>The captions of the dialogs and prompts answered so far.</summary>
    Protected ReadOnly Captions As New List(Of String)
    Protected Window As TL_SAM.Form_Main
    Private ReadOnly previousFolder As String = Environment.CurrentDirectory
    Private ReadOnly answers As New Queue(Of String)
    Private ReadOnly answered As New List(Of Form)
    Private WithEvents answerTimer As New Timer With {.Interval = 50}

    Protected Sub New()
        IO.Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        ' The worker reports back through the message loop of this thread, as in the program.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        answerTimer.Start()
    End Sub

    Protected Sub Answer(ParamArray buttons() As String)
        For Each button In buttons
            answers.Enqueue(button)
        Next
    End Sub

    Protected Sub OpenWindow()
        Window = New TL_SAM.Form_Main()
        Window.Show()
    End Sub

    ''' <summary>Pumps messages, as the program's message loop does, until the condition holds.</summary>
    Protected Sub PumpUntil(condition As Func(Of Boolean))
        Dim clock = Diagnostics.Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop Until condition() OrElse clock.Elapsed.TotalSeconds > 60
    End Sub

    ''' <summary>Waits until the worker has ended and the status bar reads Ready.</summary>
    Protected Sub WaitUntilReady()
        PumpUntil(Function() Window.ToolStripStatusLabel1.Text.EndsWith("Ready."))
    End Sub

    Private Sub answerTimer_Tick(sender As Object, e As EventArgs) Handles answerTimer.Tick
        ' A prompt that the test did not expect is declined, so that a fault ends the run.
        Dim text = If(answers.Count > 0, answers.Peek(), "No")
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToArray()
            Dim button = box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = text)
            If box IsNot Window AndAlso button IsNot Nothing AndAlso Not answered.Contains(box) Then
                answered.Add(box)
                Captions.Add(box.Text)
                If answers.Count > 0 Then answers.Dequeue()
                ' A prompt of the worker runs its own message loop on the worker's thread.
                box.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
                Return
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        answerTimer.Dispose()
        If Window IsNot Nothing AndAlso Not Window.IsDisposed Then Window.Close()
        Environment.CurrentDirectory = previousFolder
        IO.Directory.Delete(Folder, True)
    End Sub

End Class
