' Drives a USB device through the ausb_ routines. USBopen resets the download layer and opens a
' device by number into the shared hUSB handle. sendRequest builds a control setup packet for one
' of two vendor requests and hands back the first byte the device returns. USBclose releases the
' handle and ends the session. Because hUSB is module-wide, USBopen must succeed before
' sendRequest is called.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Module MyUsb

    'コマンド定義
    Public Const REQ_START_DOWNLOAD As Short = 1                 'ダウンロード開始指示　　
    Public Const REQ_CHECK_DOWNLOAD As Short = 2                 'ダウンロード完了確認　　

    'リターン定義
    Public Const OK As Short = 0 ' 通信成功
    Public Const NG As Short = 1 ' 通信失敗

    ''' <summary>
    ''' Filled by ausb_dlopen in USBopen, then read by sendRequest and USBclose.
    ''' </summary>
    Public hUSB As Integer

    Function USBopen(ByRef targadr As Integer, ByRef hndl As Integer) As Short
        Dim ret As Integer

        ' ダウンロード作業開始関数
        ' 入力:0 (偶数)
        ' 入力:1 (奇数)
        ' 入力:2 (デバッグ用)
        ' 入力:3 (リセットのみ)
        ' 入力:4 (アプリケーションでは使用できません)
        ' 
        ' return = 0:正常終了
        ret = ausb_dlstart(3)
        If ret <> AUSB_OK Then
            MsgBox(My.Resources.MSG_USBERR_INIT, MsgBoxStyle.Exclamation)
        Else
            ' デバイスを識別番号で開く関数
            ' 入力:targadr(0-15)
            ' 出力:hUSB
            ' return = 0:正常終了
            ret = ausb_dlopen(hUSB, targadr)
            If ret <> AUSB_OK Then
                MsgBox(My.Resources.MSG_USBERR_NOTFOUND, MsgBoxStyle.Exclamation)
            Else
                USBopen = OK
                Exit Function
            End If
        End If
        ' Reached on either failure, so the session started by ausb_dlstart is ended even when the
        ' device could not be opened.
        Call USBclose()
        USBopen = NG
    End Function

    Sub USBclose()
        Call ausb_dlclose(hUSB)
        Call ausb_dlend()
    End Sub

    Public Function sendRequest(ByRef command As Short, ByRef rdata As Byte) As Short
        Dim reqtype As Byte
        Dim request As Byte
        Dim ret As Short
        Dim nvalue, nindex, nlength As Integer
    
        Dim setupData(8) As Byte

        Dim readData(64) As Byte

        ' Preset so the caller gets a fixed value when the request is unknown or the transfer
        ' fails.
        rdata = &H63
        ret = NG
        ' Starts as NG. An unknown request code keeps it, so nothing is sent and NG is returned.
        sendRequest = NG
        Select Case command
        Case REQ_START_DOWNLOAD
            ' リクエストタイプ
            reqtype = &HC1
            request = &HF0
            nvalue = 0
            nindex = 0
            nlength = &H1
            ' OK marks the request as one to send.
            sendRequest = OK
        Case REQ_CHECK_DOWNLOAD
            ' リクエストタイプ
            reqtype = &HC1
            request = &HF1
            nvalue = 0
            nindex = 0
            nlength = &H1
            sendRequest = OK
        End Select

        If sendRequest = OK Then
            'Setupデータの作成
            setupData(0) = reqtype
            setupData(1) = request
            ' Each 16-bit field is stored low byte first, then high byte; with nlength = 1, bytes
            ' 6 and 7 become 1 and 0.
            setupData(2) = nvalue Mod 256
            setupData(3) = CByte(nvalue / 256)
            setupData(4) = nindex Mod 256
            setupData(5) = CByte(nindex / 256)
            setupData(6) = nlength Mod 256
            setupData(7) = CByte(nlength / 256)
            'デバイスへ送信
            ret = ausb_cntwrt(hUSB, setupData, nlength, readData)

            ' Both requests ask for one byte, so only readData(0) is returned.
            If ret = OK Then
                rdata = readData(0)
            Else
                'ログ表示（エラーコード）
                DispBinaryString(readData, nlength)
                sendRequest = NG
            End If
        End If

    End Function
    ''' <summary>
    ''' Stores Asc of each character, one byte per character; byteStr must already hold Len(charStr)
    ''' elements, and an empty string writes nothing.
    ''' </summary>
    Public Sub String2Byte(ByRef charStr As String, ByRef byteStr() As Byte)
        Dim i As Short
        Dim slen As Short
        slen = Len(charStr)
        For i = 0 To slen - 1
            byteStr(i) = Asc(Mid(charStr, i + 1, 1))
        Next
    End Sub
    ''' <summary>
    ''' Builds charStr from the first n bytes, dropping line feed and carriage return bytes.
    ''' </summary>
    Private Sub ByteToString(ByRef bstr() As Byte, ByRef n As Integer, ByRef charStr As String)
        Dim i As Integer
        charStr = ""
        For i = 0 To n - 1
            If bstr(i) <> &HA And bstr(i) <> &HD Then
                charStr = charStr & Chr(bstr(i))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Shows the first n bytes as hex, each preceded by a space, with a line break after every
    ''' fourth; bytes 1 and 171 give " 01 AB".
    ''' </summary>
    Public Sub DispBinaryString(ByRef bstr() As Byte, ByRef n As Integer)
        Dim i As Integer
        Dim [cstr] As String
        Dim count As Integer
        Dim print As String
        print = ""
        count = 0
        For i = 0 To n - 1
            ' Hex(10) is "A"; prefixing "0" and keeping two characters gives "0A".
            [cstr] = Right("0" & Hex(bstr(i)), 2)
            print = print & " " & [cstr]
            count = count + 1
            If count = 4 Then
                print = print & vbCrLf
                count = 0
            End If
        Next
        MsgBox(print)
    End Sub

End Module
