Imports System.Reflection
Imports System.Threading

' Starts the program as a player starts it and reaches the running form: its fields, code run on
' its own thread, its key events. Mono's X11 driver serves one thread's windows well, so every
' start runs on the same thread, one after another.
Public NotInheritable Class Game
    Implements IDisposable

    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public
    Private Shared ReadOnly starts As New SemaphoreSlim(0)
    Private Shared ReadOnly ends As New SemaphoreSlim(0)
    Private Shared programThread As Thread
    Private Shared failure As Exception
    Public ReadOnly Form As Form
    Public ReadOnly Output As New IO.StringWriter

    Private Shared Sub RunPrograms()
        Dim main As MethodInfo = GetType(Player).Assembly.GetType("Pongakra.My.MyApplication").GetMethod("Main", Members)
        Do
            starts.Wait()
            Try
                main.Invoke(Nothing, New Object() {New String() {}})
            Catch thrown As Exception
                failure = thrown
            End Try
            ends.Release()
        Loop
    End Sub

    Public Sub New()
        Console.SetOut(IO.TextWriter.Synchronized(Output))
        If programThread Is Nothing Then
            programThread = New Thread(AddressOf RunPrograms) With {.IsBackground = True}
            programThread.SetApartmentState(ApartmentState.STA)
            programThread.Start()
        End If
        failure = Nothing
        starts.Release()
        Dim deadline As Date = Now.AddSeconds(30)
        Do Until Form IsNot Nothing OrElse failure IsNot Nothing OrElse Now > deadline
            Thread.Sleep(50)
            For Each open As Form In Application.OpenForms
                If open.IsHandleCreated AndAlso Not open.IsDisposed Then Form = open
            Next
        Loop
        If failure IsNot Nothing Then Throw New InvalidOperationException("the program failed", failure)
        ' Playing the theme is the last thing Load does before its render loop.
        WaitFor(Function() Output.ToString().Contains("theme.mp3"))
    End Sub

    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 10)
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do Until condition() OrElse Now > deadline
            Thread.Sleep(20)
        Loop
        Assert.True(condition(), "timed out")
    End Sub

    Public Function Value(ByVal name As String, Optional ByVal target As Object = Nothing) As Object
        If target Is Nothing Then target = Form
        Return target.GetType().GetField(name, Members).GetValue(target)
    End Function

    Public Sub Assign(ByVal name As String, ByVal newValue As Object, Optional ByVal target As Object = Nothing)
        If target Is Nothing Then target = Form
        target.GetType().GetField(name, Members).SetValue(target, newValue)
    End Sub

    ' Calls a method of the form; from a test, only on the form's own thread.
    Public Sub CallForm(ByVal name As String, ParamArray ByVal args() As Object)
        Form.GetType().GetMethod(name, Members).Invoke(Form, args)
    End Sub

    ' The colour of a point of the window, read off the screen.
    Public Function Pixel(ByVal x As Integer, ByVal y As Integer) As Integer
        Dim onScreen As Point
        OnFormThread(Sub() onScreen = Form.PointToScreen(New Point(x, y)))
        Using shot As New Bitmap(1, 1), canvas As Graphics = Graphics.FromImage(shot)
            canvas.CopyFromScreen(onScreen, Point.Empty, New Size(1, 1))
            Return shot.GetPixel(0, 0).ToArgb() And &HFFFFFF
        End Using
    End Function

    ' Runs code on the form's own thread, between two frames of its render loop. (Mono's Invoke
    ' runs it on the calling thread instead.)
    Public Sub OnFormThread(ByVal action As Action)
        Form.EndInvoke(Form.BeginInvoke(action))
    End Sub

    Public Sub Press(ByVal key As Keys, Optional ByVal holdMs As Integer = 150)
        OnFormThread(Sub() CallForm("OnKeyDown", New KeyEventArgs(key)))
        Thread.Sleep(holdMs)
        If Form.IsDisposed Then Return
        OnFormThread(Sub() CallForm("OnKeyUp", New KeyEventArgs(key)))
        Thread.Sleep(100)
    End Sub

    ' True once the program's Main has returned.
    Public Function Ended() As Boolean
        Return ends.Wait(10000)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then
            OnFormThread(Sub() Form.Close())
            Assert.True(Ended(), "the program did not end")
        End If
    End Sub
End Class
