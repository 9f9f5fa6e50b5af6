Imports Xunit

Public Class Form1Tests

    <Fact>
    Public Sub ButtonsShowTheDeviceReplies()
        ' Device 4 is used by no other test, so its download state starts fresh when the buttons
        ' are clicked.
        Environment.SetEnvironmentVariable("AUSB_DEVICES", "4")
        Dim form = Global.USBdownload1.My.MyProject.Forms.Form1
        Dim results As New List(Of String)
        form.Show()
        Assert.Empty(MyUsbTests.MessagesOf(
            Sub()
                form.TargetNumber.Value = 4
                form.StartButton.PerformClick()
                results.Add(form.ResultLabel.Text)
                form.CheckButton.PerformClick()
                results.Add(form.ResultLabel.Text)
            End Sub))
        form.Close()
        ' Start replies 0 and the check that follows it replies 1, each shown by Send as OK plus
        ' two hex digits.
        Assert.Equal({"OK 00", "OK 01"}, results)
    End Sub
End Class
