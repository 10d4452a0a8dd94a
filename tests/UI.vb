Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Text
Imports System.Threading
Imports MyForms = ねこまみれふせん.My.MyProject

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs each test on one UI thread with a message loop, as Mono's Windows Forms needs, and
' starts it with no program key, notes folder or log.
Friend Module UI
    Private host As Control
    ' The messages that the dialogs answered by Answer said, in turn.
    Public Said As New List(Of String)
    Public ReadOnly Cp932 As Encoding = Encoding.GetEncoding(932)

    Sub Run(test As Action)
        If host Is Nothing Then
            Dim ready As New ManualResetEvent(False)
            Dim t As New Thread(Sub()
                                    host = New Control()
                                    host.CreateControl()
                                    ready.Set()
                                    Application.Run()
                                End Sub)
            t.SetApartmentState(ApartmentState.STA)
            t.IsBackground = True
            t.Start()
            ready.WaitOne()
        End If
        Dim failure As ExceptionDispatchInfo = Nothing
        host.Invoke(New MethodInvoker(Sub()
                                          Try
                                              Quit()
                                              Registry.CurrentUser.DeleteSubKeyTree("Software\ねこまみれふせん", False)
                                              Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run").DeleteValue("ねこまみれふせん", False)
                                              If Directory.Exists(texts) Then Directory.Delete(texts, True)
                                              File.Delete(LogFile)
                                              Said.Clear()
                                              test()
                                          Catch ex As Exception
                                              failure = ExceptionDispatchInfo.Capture(ex)
                                          End Try
                                      End Sub))
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ' Ends the program's windows and its state in memory, as quitting it would.
    Private Sub Quit()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        MyForms.Forms.Form1 = Nothing
        aika = 100
        count = 0
    End Sub

    ' The main window, as the program starts it: its default instance, shown.
    Function Start() As Form1
        MyForms.Forms.Form1.Show()
        Return MyForms.Forms.Form1
    End Function

    Function Restart() As Form1
        Quit()
        Return Start()
    End Function

    ' Lets the message loop run for a while, so that timers tick.
    Sub Pump(milliseconds As Integer)
        Dim until = DateTime.Now.AddMilliseconds(milliseconds)
        While DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ' Answers the modal dialogs that come next, one button each, and keeps what each said. As a
    ' person would, it leaves each dialog open for a second, so Form1's Timer1 (500 ms) ticks.
    Sub Answer(ParamArray buttons As String())
        Dim queue As New Queue(Of String)(buttons)
        Dim last As Form = Nothing
        Dim seen As Form = Nothing
        Dim since As DateTime
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Dim d = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal)
                               If d Is Nothing OrElse d Is last Then Return
                               If d IsNot seen Then seen = d : since = DateTime.Now
                               If DateTime.Now < since.AddSeconds(1) Then Return
                               last = d
                               Dim text = d.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                               If text IsNot Nothing Then Said.Add(CStr(text.GetValue(d)))
                               Dim name = queue.Dequeue()
                               If queue.Count = 0 Then t.Stop()
                               d.Controls.OfType(Of Button).First(Function(b) b.Text = name).PerformClick()
                           End Sub
        t.Start()
    End Sub

    ' Raises a control's own event handler, such as OnMouseDown, as Windows Forms would.
    Sub Raise(target As Control, method As String, e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

    ' The seven designs: the design menu's items, the note forms they show and their numbers.
    Function Designs(f As Form1) As ToolStripMenuItem()
        Return {f.ダンボールねこ１ToolStripMenuItem, f.ダンボールねこ２ToolStripMenuItem, f.くろねこToolStripMenuItem, f.白黒ねこToolStripMenuItem, f.おしゃべりねこToolStripMenuItem, f.ななめねこToolStripMenuItem, f.ぐっすりねこToolStripMenuItem}
    End Function
    Public ReadOnly Kinds As Type() = {GetType(Form2), GetType(Form3), GetType(Form4), GetType(Form5), GetType(Form6), GetType(Form7), GetType(Form9)}
    Public ReadOnly Numbers As Integer() = {2, 3, 4, 5, 6, 7, 9}

    Function LogFile() As String
        Return Path.Combine(loglog, "log.txt")
    End Function

    Function NoteFile(number As Integer) As String
        Return Path.Combine(texts, number & ".txt")
    End Function

    Function NoteKey(number As Integer) As RegistryKey
        Return Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん\" & number, True)
    End Function

    ' The notes on screen, oldest first.
    Function Notes() As Form()
        Return Application.OpenForms.Cast(Of Form).Where(Function(f) Not TypeOf f Is Form1 AndAlso Not TypeOf f Is Form8 AndAlso Not TypeOf f Is Form10).ToArray()
    End Function

    Function NoteText(note As Form) As String
        Return note.Controls("Label1").Text
    End Function

    Function NoteNumber(note As Form) As Integer
        Return CInt(note.Controls("Label2").Text)
    End Function

    ' Clicks an item of a note's menu.
    Sub Menu(note As Form, item As String)
        CType(note.ContextMenuStrip.Items(item & "ToolStripMenuItem"), ToolStripMenuItem).PerformClick()
    End Sub

    ' A member of a form that its own code keeps to itself, such as Timer1.
    Function Part(form As Form, name As String) As Object
        Return form.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(form)
    End Function

    ' Pastes a note through the main window, in the design that the design menu item checks.
    Function Paste(main As Form1, text As String, Optional design As ToolStripMenuItem = Nothing) As Form
        If design IsNot Nothing Then design.PerformClick()
        main.TextBox1.Text = text
        main.Button1.PerformClick()
        Return Notes().Last()
    End Function
End Module
