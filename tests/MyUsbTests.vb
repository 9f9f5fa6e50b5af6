Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The download-mode jobs through MyUsb, against the ausb.dll stand-in in stubs/. A device keeps its
''' download state while the process lives, so each test uses target numbers of its own.
''' </summary>
Public Class MyUsbTests

    ''' <summary>
    ''' Runs job, closing each message box that it shows, and returns the boxes' texts.
    ''' </summary>
    Friend Shared Function MessagesOf(job As Action) As List(Of String)
        ' The texts are added from the Tick handler, which runs on this thread whenever a modal
        ' box pumps messages, so job and handler never touch the list at the same time.
        Dim shown As New List(Of String)
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick,
            Sub()
                ' ToList copies the matching forms first, because closing a box changes
                ' Application.OpenForms while it would still be enumerated.
                For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList()
                    ' Mono's message box keeps its text in this field.
                    shown.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
                    box.Close()
                Next
            End Sub
        closer.Start()
        Try
            job()
        Finally
            ' Disposing stops the timer even when job throws, so no later tick closes forms opened
            ' by another test.
            closer.Dispose()
        End Try
        Return shown
    End Function

    <Fact>
    Public Sub StartDownloadRepliesZero()
        Environment.SetEnvironmentVariable("AUSB_DEVICES", "0")
        ' Presetting FF makes the expected 0 prove that sendRequest actually wrote the reply.
        Dim rdata As Byte = &HFF
        Dim handle As Integer
        Assert.Empty(MessagesOf(
            Sub()
                Assert.Equal(MyUsb.OK, USBopen(0, hUSB))
                Assert.Equal(MyUsb.OK, sendRequest(REQ_START_DOWNLOAD, rdata))
                USBclose()
            End Sub))
        Assert.Equal(0, rdata)
        ' After USBclose the driver is expected to answer not ready, which shows the session has
        ' ended.
        Assert.Equal(CInt(AUSB_NOTREADY), ausb_dlopen(handle, 0))
    End Sub

    <Fact>
    Public Sub CheckDownloadRepliesBusyThenDone()
        Environment.SetEnvironmentVariable("AUSB_DEVICES", "1")
        Dim rdata As Byte
        Dim replies As New List(Of Byte)
        Assert.Empty(MessagesOf(
            Sub()
                Assert.Equal(MyUsb.OK, USBopen(1, hUSB))
                ' Its result is not asserted; the start is there only so that the checks below
                ' follow one.
                sendRequest(REQ_START_DOWNLOAD, rdata)
                For check = 1 To 2
                    Assert.Equal(MyUsb.OK, sendRequest(REQ_CHECK_DOWNLOAD, rdata))
                    replies.Add(rdata)
                Next
                USBclose()
            End Sub))
        ' The first check after a start answers 1 and the second answers 0.
        Assert.Equal({CByte(1), CByte(0)}, replies)
    End Sub

    <Fact>
    Public Sub CheckWithoutStartFailsWithHexDump()
        Environment.SetEnvironmentVariable("AUSB_DEVICES", "2")
        Dim rdata As Byte
        Dim result As Short
        Dim shown = MessagesOf(
            Sub()
                USBopen(2, hUSB)
                result = sendRequest(REQ_CHECK_DOWNLOAD, rdata)
                USBclose()
            End Sub)
        Assert.Equal(MyUsb.NG, result)
        ' rdata is expected to change even though the request failed, and exactly one box holds
        ' the dump, the byte as a space and two hex digits.
        Assert.Equal(&H63, rdata)
        Assert.Equal({" 00"}, shown)
    End Sub

    <Theory>
    <InlineData("0,1,2", 5, "The target USB device was not found.")>
    <InlineData("", 0, "USB driver initialisation failed.")>
    Public Sub OpenFailureShowsMessageAndEndsSession(devices As String, target As Integer, message As String)
        Environment.SetEnvironmentVariable("AUSB_DEVICES", devices)
        Dim result As Short
        Dim handle As Integer
        Assert.Equal({message}, MessagesOf(Sub() result = USBopen(target, hUSB)))
        Assert.Equal(MyUsb.NG, result)
        ' A failed open is expected to leave the driver not ready, just as USBclose does.
        Assert.Equal(CInt(AUSB_NOTREADY), ausb_dlopen(handle, 0))
    End Sub

    <Fact>
    Public Sub UnknownRequestSendsNothing()
        Environment.SetEnvironmentVariable("AUSB_DEVICES", "3")
        Dim rdata As Byte
        Dim result As Short
        Assert.Empty(MessagesOf(
            Sub()
                USBopen(3, hUSB)
                ' Request 99 is expected to return NG without showing any message box.
                result = sendRequest(99, rdata)
                USBclose()
            End Sub))
        Assert.Equal(MyUsb.NG, result)
        Assert.Equal(&H63, rdata)
    End Sub
End Class
