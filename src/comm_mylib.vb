' Timing helpers. SecondWait spins on Now without yielding, while mSecWait spins on GetTickCount
' and calls DoEvents so the UI keeps responding. StopWatchStart and then StopWatchStop turn a
' stored tick count into elapsed milliseconds in the same ByRef variable.
Option Strict Off
Option Explicit On
Module comm_mylib
    'Standard Moudule

	Public Const OK As Short = 0
	Public Const NG As Short = 1

	Public Declare Function GetTickCount Lib "kernel32" () As Integer

	Public Sub SecondWait(ByRef waitSec As Short)
		Dim crrTime As Date
		Dim watchTime As Date

		watchTime = Now()
		Do 
			crrTime = Now()
		Loop Until System.DateTime.FromOADate(watchTime.ToOADate() + TimeSerial(0, 0, waitSec).ToOADate()) <= crrTime
	End Sub

	Public Function mSecWait(ByRef waitMsec As Short) As Short
		Dim strTime As Integer
		Dim crrTime As Integer
		Dim ansTime As Integer
		Dim rtn As Short

		rtn = OK
		strTime = comm_mylib.GetTickCount
		Do 
			System.Windows.Forms.Application.DoEvents()
			crrTime = comm_mylib.GetTickCount
			' A later reading below the start means the counter wrapped, so the wait ends early
			' with NG instead of looping on a negative difference.
			If strTime > crrTime Then
				rtn = NG
				Exit Do
			End If
			ansTime = crrTime - strTime
		Loop Until ansTime >= waitMsec
		mSecWait = rtn
	End Function

	Public Function StopWatchStart(ByRef getTime As Integer) As Short
			'start
		getTime = comm_mylib.GetTickCount
		StopWatchStart = OK
	End Function

	Public Function StopWatchStop(ByRef getTime As Integer) As Short
		Dim getTimer As Short
		Dim anstime As Integer

		anstime = comm_mylib.GetTickCount
		If getTime > anstime Then
			getTimer = NG
		Else
			getTimer = OK
		End If
		getTime = anstime - getTime
		StopWatchStop = getTimer
	End Function

	Public Function MilliSecGet(ByRef getTime As Integer) As Short
			'start
		getTime = comm_mylib.GetTickCount
		MilliSecGet = OK
	End Function
End Module
