' Edits the text of an existing note and hands the result back to Form1. Load applies the font
' saved in the registry, minimizes Form1 and reads the note file (named by all, inside the texts
' folder) into TextBox1, with a copy in Label1. It also reads the note's saved position and form
' number from the registry into this form's boxes and Form1's. Button1 copies the text to Form1,
' shows the note form chosen by the form number, rewrites the file, may append a log entry, then
' clears Form1's boxes and closes.
Imports System.IO
Imports System.Text
Imports Microsoft.Win32

Public Class Form8
    Dim locX As String
    Dim locY As String
    Dim formNumber As String
    Dim extraValue As String
    Dim dai As String
    Dim newmemo As Boolean

    Private mousePoint As Point

    Public Sub New()
        InitializeComponent()
        AddHandler Me.MouseDown, AddressOf Form8_MouseDown
    End Sub

    Private Sub Form8_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Sets the shared count back to zero whenever this form closes.
        count = 0
    End Sub

    Private Sub Form8_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        mousePoint = New Point(e.X, e.Y)
    End Sub

    ''' <summary>
    ''' While the left button is held, the form moves by the cursor's shift from the point saved at
    ''' mouse down. For example, pressed at (10,10) and now at (15,12), the form moves 5 right and 2
    ''' down.
    ''' </summary>
    Private Sub Form8_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If (e.Button And Windows.Forms.MouseButtons.Left) = Windows.Forms.MouseButtons.Left Then
            Me.Left += e.X - mousePoint.X
            Me.Top += e.Y - mousePoint.Y
        End If
    End Sub

    Private Sub Form8_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん", True)
        Dim fontname As String
        Dim fontsize As String

        fontname = key.GetValue("fontname")
        fontsize = key.GetValue("fontsize")
        key.Close()
        'レジストリキーがなければ（最初から）
        If fontname = "" Then
        Else 'ある場合は書き込まれている内容を表示
            TextBox1.Font = New Font(fontname, fontsize)
        End If

        Form1.WindowState = FormWindowState.Minimized
        Form1.ShowInTaskbar = False

        dai = texts & "\" & all & ".txt"
        TextFile = New StreamReader(dai, System.Text.Encoding.GetEncoding(932))
        TextBox1.Text = TextFile.ReadToEnd
        ' Label1 keeps the text as loaded so that Button1_Click can tell whether it was edited.
        Label1.Text = TextBox1.Text
        TextFile.Close()

        Dim locationkey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\ねこまみれふせん\" & all, False)
        ' With no subkey for this note, formNumber stays unset, so Button1_Click falls to its last
        ' branch and shows Form2.
        If locationkey Is Nothing Then
            Return
        Else
            TextBox2.Text = CInt(locationkey.GetValue("LocationX"))
            TextBox3.Text = CInt(locationkey.GetValue("LocationY"))
            TextBox4.Text = CInt(locationkey.GetValue("FormName"))

            locX = TextBox2.Text
            locY = TextBox3.Text
            formNumber = TextBox4.Text

            ' The same three values also go into Form1's boxes, which Button1_Click clears again.
            Form1.TextBox2.Text = CInt(locationkey.GetValue("LocationX"))
            Form1.TextBox3.Text = CInt(locationkey.GetValue("LocationY"))
            Form1.TextBox4.Text = CInt(locationkey.GetValue("FormName"))
            locationkey.Close()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim frm2 As New Form2
        Dim frm3 As New Form3
        Dim frm4 As New Form4
        Dim frm5 As New Form5
        Dim frm6 As New Form6
        Dim frm7 As New Form7
        Dim frm9 As New Form9
        Form1.TextBox1.Text = TextBox1.Text
        ' newmemo is True only when the text differs from what was loaded, and only then can a log
        ' entry be written.
        If TextBox1.Text = Label1.Text Then
            newmemo = False
        Else
            newmemo = True
        End If

        'フォームを作る↓
        If formNumber = 2 Then
            frm2.Show()
        ElseIf formNumber = 3 Then
            frm3.Show()

        ElseIf formNumber = 4 Then
            frm4.Show()

        ElseIf formNumber = 5 Then
            frm5.Show()

        ElseIf formNumber = 6 Then
            frm6.Show()

        ElseIf formNumber = 7 Then
            frm7.Show()

        ElseIf formNumber = 9 Then
            frm9.Show()
        Else
            frm2.Show()
        End If

        dai = texts & "\" & all & ".txt"
        ' The note's file keeps the text read at Load until the new text replaces it here.
        File.Delete(dai)
        ' The file is written with code page 932, the same encoding Load uses to read it, so the
        ' text round-trips.
        Dim noteWriter As StreamWriter = New StreamWriter(dai, False, System.Text.Encoding.GetEncoding(932))
        noteWriter.Write(TextBox1.Text)
        noteWriter.Close()

        ' Logging needs both the menu check in Form1 and a changed text. Each entry is appended
        ' with the current time, the old text from Label1 and the new text.
        If Form1.ログをとるToolStripMenuItem.Checked = True And newmemo = True Then
            Dim logfile As String
            logfile = loglog + "\log.txt"
            Dim nowtime As DateTime
            Dim logWriter As StreamWriter = New StreamWriter(logfile, True, System.Text.Encoding.GetEncoding(932))
            nowtime = DateTime.Now
            logWriter.Write(vbCrLf + "変更日")
            logWriter.Write(nowtime.ToString + vbCrLf)
            logWriter.Write("（変更前）" + vbCrLf + Label1.Text)
            logWriter.Write(vbCrLf + "（変更後）" + vbCrLf + TextBox1.Text + vbCrLf)
            logWriter.Close()
        End If

        ' Clears all five of Form1's text boxes before this form closes.
        Form1.TextBox1.Text = ""
        Form1.TextBox2.Text = ""
        Form1.TextBox3.Text = ""
        Form1.TextBox4.Text = ""
        Form1.TextBox5.Text = ""



        Me.Close()
    End Sub

End Class
