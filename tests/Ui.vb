Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the programs' windows as a user would: answers the modal windows they open (message boxes
''' and dialogs of the test's own process) and waits while their timers run.
''' </summary>
Module Ui
    ''' <summary>
    ''' Runs Action; each modal window it opens is passed once to Reply, which answers it: with the
    ''' result it returns, or itself (returning None). Returns the texts shown.
    ''' </summary>
    Public Function Answering(ByVal Reply As Func(Of Form, DialogResult), ByVal Action As Action) As List(Of String)
        Dim Shown As New List(Of String)
        Dim Answered As New HashSet(Of Form)
        Dim Timer As New Timer With {.Interval = 100}
        AddHandler Timer.Tick, Sub()
                                   For Each Window As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not Window.Modal OrElse Not Answered.Add(Window) Then Continue For
                                       Dim Text As FieldInfo = Window.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       Shown.Add(If(Text Is Nothing, Window.Text, CStr(Text.GetValue(Window))))
                                       Dim Result As DialogResult = Reply(Window)
                                       If Result <> DialogResult.None Then Window.DialogResult = Result
                                   Next
                               End Sub
        Timer.Start()
        Try
            Action()
        Finally
            Timer.Stop()
        End Try
        Return Shown
    End Function

    Public Function Answering(ByVal Result As DialogResult, ByVal Action As Action) As List(Of String)
        Return Answering(Function(w) Result, Action)
    End Function

    ''' <summary>Lets the windows run until Condition holds (False after Seconds).</summary>
    Public Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 20) As Boolean
        Dim Until As Date = Date.Now.AddSeconds(Seconds)
        While Not Condition() AndAlso Date.Now < Until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return Condition()
    End Function

    ''' <summary>Raises a control's protected On… event method, as a click of the user does.</summary>
    Public Sub Raise(ByVal Target As Object, ByVal EventName As String, ByVal Args As EventArgs)
        Target.GetType.GetMethod("On" & EventName, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {Args.GetType}, Nothing).Invoke(Target, {Args})
    End Sub

    Public ReadOnly Folder As String = Application.StartupPath

    Public Sub WriteConfig(ByVal Text As String)
        File.WriteAllText(Path.Combine(Folder, "Config.ini"), Text.Replace(vbLf, vbCrLf))
    End Sub
End Module
