Imports Microsoft.Win32

Public Class Form10

    'タイマーをセットボタンをクリック
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' all is set by the note after Show, so it is read here, not in Load. The note's Timer1
        ' compares this text with the clock in the same "yyyy/MM/dd HH:mm" form.
        Dim reg As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\ねこまみれふせん\" & all)
        reg.SetValue("timertime", DateTimePicker1.Value.ToString("yyyy/MM/dd HH:mm"))
        reg.Close()
        Me.Close()
    End Sub
End Class
