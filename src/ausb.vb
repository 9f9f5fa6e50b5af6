' Declares the ausb.dll and kernel32 entry points and wraps those that take buffer addresses. Each
' wrapper fills or allocates a Byte array and pins it with GCHandle so the garbage collector
' cannot move it. It then takes the address of element 0 through VB_GetAddress, passes that
' address as an Integer to the aliased raw function, and frees the pin after the call returns.
' Strings travel as one byte per character in both directions.
Option Strict Off
Option Explicit On
Module ausb
	'	  'ausb.DLL functions()

	Public Declare Function ausb_start Lib "ausb.dll" (ByVal lngTmout As Integer) As Integer
	Public Declare Function ausb_open Lib "ausb.dll" (ByRef lnghDev As Integer, ByVal lngMyid As Integer) As Integer
	Public Declare Function ausb_close Lib "ausb.dll" (ByVal lnghDev As Integer) As Integer
	Public Declare Function ausb_end Lib "ausb.dll" () As Integer
	''' <summary>
	''' This raw form takes a buffer address and a byte count; the ausb_write wrapper below builds
	''' and pins that buffer.
	''' </summary>
	Public Declare Function ausb_write32 Lib "ausb.dll" Alias "ausb_write" (ByVal lnghDev As Integer, ByVal lngpWrtBuffer As Integer, ByVal lngCnt As Integer) As Integer

	''' <summary>
	''' The driver writes the number of bytes actually read into lngRdCnt, and ausb_read uses that
	''' number to limit the conversion.
	''' </summary>
	Public Declare Function ausb_read32 Lib "ausb.dll" Alias "ausb_read" (ByVal lnghDev As Integer, ByVal lngpRdBuffer As Integer, ByVal lngCnt As Integer, ByRef lngRdCnt As Integer) As Integer

	Public Declare Function ausb_clear Lib "ausb.dll" (ByVal lnghDev As Integer) As Integer
	Public Declare Function ausb_trigger Lib "ausb.dll" (ByVal lnghDev As Integer) As Integer
	Public Declare Function ausb_readstb Lib "ausb.dll" (ByVal lnghDev As Integer, ByRef lngSTB As Integer) As Integer
	Public Declare Function ausb_timeout Lib "ausb.dll" (ByVal lngTmout As Integer) As Integer
	Public Declare Function ausb_local Lib "ausb.dll" (ByVal lnghDev As Integer) As Integer
	Public Declare Function ausb_llo Lib "ausb.dll" (ByVal lnghDev As Integer) As Integer
	Public Declare Function ausb_idscan32 Lib "ausb.dll" Alias "ausb_idscan" (ByVal lngRdCnt As Integer, ByVal lngpBuffer As Integer, ByRef lngCnt As Integer) As Integer
	Public Declare Function ausb_cntwrt32 Lib "ausb.dll" Alias "ausb_cntwrt" (ByVal lnghDev As Integer, ByVal lngpBuffer As Integer, ByVal lngRdCnt As Integer, ByVal lngpRdBuffer As Integer) As Integer
	Public Declare Function ausb_dlstart Lib "ausb.dll" (ByVal lngTmout As Integer) As Integer
	Public Declare Function ausb_dlopen Lib "ausb.dll" (ByRef lnghDev As Integer, ByVal lngMyNo As Integer) As Integer
	Public Declare Function ausb_dlclose Lib "ausb.dll" (ByVal lnghDev As Integer) As Integer
	Public Declare Function ausb_dlend Lib "ausb.dll" () As Integer
	Public Declare Function ausb_dlwrite32 Lib "ausb.dll" Alias "ausb_dlwrite" (ByVal lnghDev As Integer, ByVal lngpBuffer As Integer, ByVal lngCnt As Integer) As Integer

	''' <summary>
	''' MulDiv(n, 1, 1) returns n. With the byte passed ByRef, n is the pointer the call receives,
	''' so the result is used as the buffer address. Callers pin the array first, so that the address
	''' stays valid until the driver call has returned.
	''' </summary>
	Public Declare Function VB_GetAddress Lib "kernel32" Alias "MulDiv" (ByRef bytNum As Byte, ByVal lngone As Integer, ByVal lngone_ As Integer) As Integer
	Public Declare Sub mSecSleep Lib "kernel32" Alias "Sleep" (ByVal lngmSec As Integer)

	Public Function ausb_write(ByRef lnghDev As Integer, ByRef strCmd As String) As Integer
			'ausb_write()
		Dim i As Short
		Dim lngAdr As Integer
		Dim lngCnt As Integer
		Dim lngRet As Integer

		lngCnt = Len(strCmd)
		' Bounds 0 to lngCnt + 1 give lngCnt + 2 bytes, so element 0 exists even for an empty
		' string. For "*RST", six bytes are made, four are filled, and the driver is told 4.
		Dim bytTrmDt(lngCnt + 1) As Byte
		For i = 0 To lngCnt - 1
			' Asc returns the current ANSI code-page value, so a character coded above 255
			' overflows the Byte; i being Short also limits the loop to 32767 characters.
			bytTrmDt(i) = Asc(Mid(strCmd, i + 1, 1))
		Next 
		' The array must be pinned before its address is taken and stay pinned until the driver
		' returns, or the collector could move it during the transfer.
		Dim pin As GCHandle = GCHandle.Alloc(bytTrmDt, GCHandleType.Pinned)
		lngAdr = VB_GetAddress(bytTrmDt(0), 1, 1)
		lngRet = ausb_write32(lnghDev, lngAdr, lngCnt)
		pin.Free()
		ausb_write = lngRet
	End Function

	Public Function ausb_read(ByRef lnghDev As Integer, ByRef strReadDt As String, ByRef lngCnt As Integer, ByRef lngRdCnt As Integer) As Integer
			'ausb_read()
		Dim i As Short
		Dim lngRet As Integer
		Dim lngAdr As Integer
		' lngCnt is the capacity offered to the driver; two spare bytes are allocated beyond it.
		Dim bytRdDt(lngCnt + 1) As Byte

		Dim pin As GCHandle = GCHandle.Alloc(bytRdDt, GCHandleType.Pinned)
		lngAdr = VB_GetAddress(bytRdDt(0), 1, 1)
		lngRet = ausb_read32(lnghDev, lngAdr, lngCnt, lngRdCnt)
		pin.Free()
		' The string is cleared before the status check, so a failed read returns an empty string.
		' On success only lngRdCnt bytes are converted: for example, a capacity of 100 with 12
		' bytes read yields a 12-character string.
		strReadDt = ""
		If lngRet = AUSB_OK Then
			For i = 0 To lngRdCnt - 1
				strReadDt = strReadDt & Chr(bytRdDt(i))
			Next 
		End If
		ausb_read = lngRet
	End Function

	''' <summary>
	''' The caller's array is pinned as given, so its length must cover whatever the driver writes;
	''' an empty array fails at bytMyid(0) before any call is made.
	''' </summary>
	Public Function ausb_idscan(ByRef lngRdCnt As Integer, ByRef bytMyid() As Byte, ByRef lngCnt As Integer) As Integer
			'ausb_idscan()
		Dim lngRet As Integer
		Dim lngAdr As Integer

		Dim pin As GCHandle = GCHandle.Alloc(bytMyid, GCHandleType.Pinned)
		lngAdr = VB_GetAddress(bytMyid(0), 1, 1)
		lngRet = ausb_idscan32(lngRdCnt, lngAdr, lngCnt)
		pin.Free()
		ausb_idscan = lngRet
	End Function

	Public Function ausb_cntwrt(ByRef lnghDev As Integer, ByRef bytDt() As Byte, ByRef lngCnt As Integer, ByRef bytRdDt() As Byte) As Integer
			'ausb_cntwrt()
		Dim lngRet As Integer
		Dim lngAdrA As Integer
		Dim lngAdrB As Integer

		Dim pinA As GCHandle = GCHandle.Alloc(bytDt, GCHandleType.Pinned)
		' Both arrays stay pinned across the single driver call that receives both addresses.
		Dim pinB As GCHandle = GCHandle.Alloc(bytRdDt, GCHandleType.Pinned)
		lngAdrA = VB_GetAddress(bytDt(0), 1, 1)
		lngAdrB = VB_GetAddress(bytRdDt(0), 1, 1)
		lngRet = ausb_cntwrt32(lnghDev, lngAdrA, lngCnt, lngAdrB)
		pinA.Free()
		pinB.Free()
		ausb_cntwrt = lngRet
	End Function

	Public Function ausb_dlwrite(ByRef lnghDev As Integer, ByRef strCmd As String) As Integer
			'ausb_dlwrite()
		Dim i As Short
		Dim lngAdr As Integer
		Dim lngCnt As Integer
		Dim lngRet As Integer

		lngCnt = Len(strCmd)
		' Unlike ausb_write, the bound here is lngCnt, giving lngCnt + 1 bytes; one element still
		' exists for an empty string.
		Dim bytTrmDt(lngCnt) As Byte
		For i = 0 To lngCnt - 1
			bytTrmDt(i) = Asc(Mid(strCmd, i + 1, 1))
		Next 
		Dim pin As GCHandle = GCHandle.Alloc(bytTrmDt, GCHandleType.Pinned)
		lngAdr = VB_GetAddress(bytTrmDt(0), 1, 1)
		lngRet = ausb_dlwrite32(lnghDev, lngAdr, lngCnt)
		pin.Free()
		ausb_dlwrite = lngRet
	End Function
End Module
