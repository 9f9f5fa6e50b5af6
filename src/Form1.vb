Option Strict Off
Option Explicit On
Public Class Form1

    Private Sub StartButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StartButton.Click
        Send(REQ_START_DOWNLOAD)
    End Sub

    Private Sub CheckButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CheckButton.Click
        Send(REQ_CHECK_DOWNLOAD)
    End Sub

    ''' <summary>
    ''' Opens the target device, sends the request and closes. The label shows OK and the reply byte as
    ''' two hex digits, or NG.
    ''' </summary>
    Private Sub Send(ByVal request As Short)
        Dim rdata As Byte
        Dim ret As Short

        ret = USBopen(TargetNumber.Value, hUSB)
        If ret = MyUsb.OK Then
            ret = sendRequest(request, rdata)
            Call USBclose()
        End If
        If ret = MyUsb.OK Then
            ResultLabel.Text = "OK " & rdata.ToString("X2")
        Else
            ResultLabel.Text = "NG"
        End If
    End Sub
End Class
