' Status codes for the ausb.dll calls. ausb_read checks its result against AUSB_OK before
' converting the received bytes, while every other wrapper passes the code back unchanged.
Option Strict Off
Option Explicit On
Module AUSBgloval
    
    Public Const AUSB_OK As Short = 0 '正常終了
    Public Const AUSB_INITNG As Short = 1 '初期化失敗
    Public Const AUSB_NOTREADY As Short = 2 'AUSB_start未実行
    Public Const AUSB_NOTARG As Short = 3 '対象デバイス未検出
    Public Const AUSB_MULTIOPEN As Short = 4 'すでにopenされている
    Public Const AUSB_MULTIOPEN2 As Short = 5 '次にAAUSB_openする事ができない
    Public Const AUSB_INVALIDHNDL As Short = 6 '無効なハンドルが指定された
    Public Const AUSB_SIZEOVER As Short = 7 '渡されたデータ数量が設定可能日数量を超える
    Public Const AUSB_TIMEOUT As Short = 8 'タイムオーバー（転送時）？
    Public Const AUSB_CANTCLOSE As Short = 9 'clossできない（本体がreadへ返信途中）
    Public Const AUSB_STALL As Short = 10 '対象デバイスへのデータ転送ミス
    Public Const AUSB_MEMINSUFF As Short = 11 'メモリ不足でcls
End Module
