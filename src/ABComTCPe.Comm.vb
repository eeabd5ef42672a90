Option Strict Off
Option Explicit On
Imports System.IO.Ports
Partial Public Class ABComTCPe
	Inherits System.Windows.Forms.UserControl
	
    'Global Var
	
	' 5 sec for serial port modbus; 1 sec for close loop.

    Private Function readCLXreadResponse(ByRef DataValues As Object) As Short

        Dim bytes_rcvd As Short, buffer(500) As Byte ' Buffer for received data.
        Dim DTypCode(2) As Byte
        Dim i, TmpInt As Integer
        Dim tmpSht, tmpSht1 As Short
        Dim tmptxt As String
        Dim TmpLng As Long
        Dim tmpULng As ULong
        Dim TmpSsht, TmpSsht1 As Short
        Dim FltHigh, FltLow As Integer
        Dim FTmp As Single
        Dim tmpEsht As Short
        Dim TmpByte(8) As Byte

        tmptxt = My.Forms.tcpip.clientReadSyncModConnection(buffer, bytes_rcvd)
        If bytes_rcvd > 1 Then
            DTypCode(0) = buffer(72)
            DTypCode(1) = buffer(73)
            TmpByte(0) = buffer(bytes_rcvd - 2)
            TmpByte(1) = buffer(bytes_rcvd - 1)

            Dim t As System.Type
            t = DataValues.GetType()

            '    'STRING
            If DTypCode(0) = &HA0 And DTypCode(1) = 2 Then
                tmpSht = buffer(75)  ' str length
                Dim RetStrByte(300) As Byte

                For i = 0 To tmpSht - 1
                    RetStrByte(i) = buffer(80 + i)
                Next
                RetStrByte(tmpSht) = 0
                Dim enc As New System.Text.ASCIIEncoding()
                Dim s As String
                s = enc.GetString(RetStrByte, 0, tmpSht)
                If IsArray(DataValues) Then
                    DataValues(1) = s
                Else
                    DataValues = s
                End If
            End If

            'udint
            If DTypCode(0) = &HD3 Then
                tmpULng = CLng(buffer(bytes_rcvd - 1)) * 16777216 + CLng(buffer(bytes_rcvd - 2)) * 65536 + CLng(buffer(bytes_rcvd - 3)) * 256 + CLng(buffer(bytes_rcvd - 4))
                If IsArray(DataValues) Then
                    DataValues(1) = tmpULng
                Else
                    DataValues = tmpULng
                End If
            End If

            'BOOLEAN
            If DTypCode(0) = &HC1 Then
                tmpSht1 = TmpByte(0)
                tmpSht = TmpByte(1)
                If tmpSht = &HFF Then
                    If IsArray(DataValues) Then
                        DataValues(1) = 1
                    Else
                        DataValues = 1
                    End If
                Else
                    If IsArray(DataValues) Then
                        DataValues(1) = 0
                    Else
                        DataValues = 0
                    End If
                End If
            End If

            'INT
            If DTypCode(0) = &HC3 Then
                tmpSht1 = TmpByte(0)
                tmpSht = TmpByte(1)
                TmpInt = tmpSht * 256 + tmpSht1
                LongToSIgnedInt(TmpInt, tmpEsht)
                If IsArray(DataValues) Then
                    DataValues(1) = tmpEsht
                Else
                    DataValues = tmpEsht
                End If
            End If
            '  'dint
            If DTypCode(0) = &HC4 Then
                tmpSht1 = &H7F And buffer(bytes_rcvd - 1)
                TmpLng = CLng(tmpSht1 * 16777216) + CLng(buffer(bytes_rcvd - 2) * 65536) + buffer(bytes_rcvd - 3) * 256 + buffer(bytes_rcvd - 4)
                If buffer(bytes_rcvd - 1) And &H80 Then TmpLng = TmpLng Or &H80000000
                If IsArray(DataValues) Then
                    DataValues(1) = TmpLng
                Else
                    DataValues = TmpLng
                End If
            End If

            If DTypCode(0) = &HCA Then
                tmpSht1 = buffer(bytes_rcvd - 2)
                tmpSht = buffer(bytes_rcvd - 1)
                FltHigh = tmpSht * 256 + tmpSht1
                TmpSsht1 = buffer(bytes_rcvd - 4)
                TmpSsht = buffer(bytes_rcvd - 3)
                FltLow = TmpSsht * 256 + TmpSsht1
                FTmp = LongFloatToDec(FltHigh, FltLow)
                If IsArray(DataValues) Then
                    DataValues(1) = FTmp
                Else
                    DataValues = FTmp
                End If
            End If
        End If

    End Function
	
	Private Sub OpenSLC505session()
		
		Dim bytes_rcvd As Short ' Count of bytes received
		Dim buffer(500) As Byte
		Dim buff_size As Short
		Dim tmptxt As String
		Dim buffer2(212) As Byte
		
		
		'|| TCP level packets (connection based)
		
		If xactionID < 65000 Then
			xactionID = xactionID + 1
		Else
			xactionID = 1
		End If
		buffer2(0) = &H1
		buffer2(1) = &H1 'TICP
		buffer2(2) = 0
		buffer2(3) = 0
		buffer2(4) = 0
		buffer2(5) = 0
		buffer2(6) = 0
		buffer2(7) = 0
		buffer2(8) = 0
		buffer2(9) = 0
		buffer2(10) = 0
		buffer2(11) = 0
		buffer2(12) = 0
		buffer2(13) = 4
		buffer2(14) = 0
		buffer2(15) = 5
		buffer2(16) = 0
		buffer2(17) = 0
		buffer2(18) = 0
		buffer2(19) = 0
		buffer2(20) = 0
		buffer2(21) = 0
		buffer2(22) = 0
		buffer2(23) = 0
		buffer2(24) = 0
		buffer2(25) = 0
		buffer2(26) = 0
		buffer2(27) = 0
		buff_size = 28
		
		' Send request packet.
		If m_TriggerSendRecMessageEvent Then RaiseEvent CommSendBytes(buffer2, buff_size)
		My.Forms.tcpip.clientSendData(buffer2, buff_size)
		
		tmptxt = My.Forms.tcpip.clientReadSyncModConnection(buffer, bytes_rcvd)
		If m_TriggerSendRecMessageEvent Then RaiseEvent CommRecBytes(buffer, bytes_rcvd)
		
		SessionHandleBytes(4) = buffer(4)
		SessionHandleBytes(5) = buffer(5)
		SessionHandleBytes(6) = buffer(6)
		SessionHandleBytes(7) = buffer(7)
	End Sub
	
	Private Sub OpenCLXsession()
		
		Dim bytes_rcvd As Short ' Count of bytes received
		Dim buffer(500) As Byte
		Dim buff_size As Short
		Dim tmptxt As String
		Dim buffer2(212) As Byte
		'|| TCP level packets (connection based)
		
		If xactionID < 65000 Then
			xactionID = xactionID + 1
		Else
			xactionID = 1
		End If
		buffer2(0) = &H65
		buffer2(1) = &H0
		buffer2(2) = 4
		buffer2(3) = 0
		buffer2(4) = 0
		buffer2(5) = 0
		buffer2(6) = 0
		buffer2(7) = 0
		buffer2(8) = 0
		buffer2(9) = 0
		buffer2(10) = 0
		buffer2(11) = 0
		buffer2(12) = xactionID >> 8 And &HFF
		buffer2(13) = xactionID And &HFF
		buffer2(14) = 0
		buffer2(15) = 0
		buffer2(16) = 0
		buffer2(17) = 0
		buffer2(18) = 0
		buffer2(19) = 0
		buffer2(20) = 0
		buffer2(21) = 0
		buffer2(22) = 0
		buffer2(23) = 0
		buffer2(24) = 1
		buffer2(25) = 0
		buffer2(26) = 0
		buffer2(27) = 0
		buff_size = 28
		
		' Send request packet.
		My.Forms.tcpip.clientSendData(buffer2, buff_size)
		
		tmptxt = My.Forms.tcpip.clientReadSyncModConnection(buffer, bytes_rcvd)
		
		SessionHandleBytes(4) = buffer(4)
		SessionHandleBytes(5) = buffer(5)
		SessionHandleBytes(6) = buffer(6)
		SessionHandleBytes(7) = buffer(7)
	End Sub
	
	Private Sub CIPconnectionOpen()
		
		Dim bytes_rcvd As Short ' Count of bytes received
		Dim buffer(500) As Byte
		Dim buff_size As Short
		Dim tmptxt As String
		Dim buffer2(212) As Byte
		
		
		'|| Application level packet (send_rr_data)
		
		If xactionID < 65000 Then
			xactionID = xactionID + 1
		Else
			xactionID = 1
		End If
        buffer2(0) = &H6F

        buffer2(1) = &H0
		buffer2(2) = 64
		buffer2(3) = 0
		buffer2(4) = SessionHandleBytes(4)
		buffer2(5) = SessionHandleBytes(5)
		buffer2(6) = SessionHandleBytes(6)
		buffer2(7) = SessionHandleBytes(7)
		buffer2(8) = 0
		buffer2(9) = 0
		buffer2(10) = 0
		buffer2(11) = 0
		buffer2(12) = 0
		buffer2(13) = 0
		buffer2(14) = 0
		buffer2(15) = 1
		buffer2(16) = 0
		buffer2(17) = 24
		buffer2(18) = 29
		buffer2(19) = &HCE
		buffer2(20) = 0
		buffer2(21) = 0
		buffer2(22) = 0
		buffer2(23) = 0
		buffer2(24) = 0
		buffer2(25) = 0
		buffer2(26) = 0
		buffer2(27) = 0
		buffer2(28) = 0
		buffer2(29) = 0
		buffer2(30) = 2
		buffer2(31) = 0
		buffer2(32) = 0
		buffer2(33) = 0
		buffer2(34) = 0
		buffer2(35) = 0
		buffer2(36) = &HB2
		buffer2(37) = 0
		buffer2(38) = 48
		buffer2(39) = 0
		buffer2(40) = &H54
		buffer2(41) = 2
		buffer2(42) = &H20
		buffer2(43) = 6
		buffer2(44) = &H24
		buffer2(45) = 1
		buffer2(46) = 7
		buffer2(47) = &HE8
		buffer2(48) = 0
		buffer2(49) = 0
		buffer2(50) = 4
		buffer2(51) = &H80
		buffer2(52) = &H80
		buffer2(53) = &H68
		buffer2(54) = 0
		buffer2(55) = 23
		buffer2(56) = 7
		buffer2(57) = &H22
		buffer2(58) = 1
		buffer2(59) = 0
		buffer2(60) = &HF2
		buffer2(61) = &HC
		buffer2(62) = 2
		buffer2(63) = 0
		buffer2(64) = 0
		buffer2(65) = 0
		buffer2(66) = 0
		buffer2(67) = 0
		buffer2(68) = &HE0
		buffer2(69) = &H70
		buffer2(70) = &H72
		buffer2(71) = 0
		buffer2(72) = &HF6
		buffer2(73) = &H43
		buffer2(74) = &HE0
		buffer2(75) = &H70
		buffer2(76) = &H72
		buffer2(77) = 0
		buffer2(78) = &HF6
		buffer2(79) = &H43
		buffer2(80) = &HA3
		buffer2(81) = 3
		buffer2(82) = 1
		buffer2(83) = m_PLC_CPU_SlotLocation
		buffer2(84) = &H20
		buffer2(85) = 2
		buffer2(86) = &H24
		buffer2(87) = 1
		buff_size = 88
		
		' Send request packet.
        My.Forms.tcpip.clientSendData(buffer2, buff_size)

        tmptxt = My.Forms.tcpip.clientReadSyncModConnection(buffer, bytes_rcvd)

        ConnectionID(0) = buffer(44)
        ConnectionID(1) = buffer(45)
        ConnectionID(2) = buffer(46)
        ConnectionID(3) = buffer(47)
	End Sub
	
	Private Overloads Function WritePLCtcp(ByRef pstr As String, ByRef ABValue As Object, Optional ByRef ReadSize As Short = 0, Optional ByRef ioType As Short = 0) As Short

	End Function

    Overloads Function WritePLC(ByRef pstr As String, ByRef ABValue As Object, Optional ByRef ReadSize As Short = 0, Optional ByRef ioType As Short = 0) As Short

        Dim TIp As Date 'read mod function
        Dim WT_Ret, tmpsht As Short
        Dim tstr As String
        Dim Tmp As Object
        Dim qstr As Object

        Try
            TIp = Now
            Do While Rdone = 0
                System.Windows.Forms.Application.DoEvents()
                If DateDiff(DateInterval.Second, TIp, Now) > 1 Then Rdone = -1
            Loop

            ReadLockOut = True
            Wnext = -1

            If IsNothing(ReadSize) Then ReadSize = 1

            If InStr(pstr, ":") > 0 Or InStr(pstr, "/") > 0 Then
                qstr = pstr
            Else
                Tmp = ABDriver.ColTagName(pstr)
                If IsNothing(Tmp) Then
                    WritePLC = False
                    Exit Function
                End If
                qstr = ABDriver.MESS(Tmp).REGAB
            End If

            ReadScanLast = False
            WT_Ret = ABWritePLC(qstr, ABValue, ReadSize)
            WritePLC = WT_Ret

            Dim bstr(500) As Byte
            tstr = My.Forms.tcpip.clientReadSyncMod(bstr, tmpsht, m_CommWaitTimeout)
            If tstr = "" Then
                RespStatus = GOODRESP
                If m_TriggerSendRecMessageEvent Then RaiseEvent CommRecBytes(bstr, tmpsht)
            Else
                RespStatus = ERRORTIMEOUT
            End If
            ErrorStr = tstr

            ReadLockOut = False
            Rdone = -1

        Catch ex As Exception
            RespStatus = ERRORSTATUS
            ErrorStr = ex.Message
            ReadLockOut = False
            Rdone = -1
        End Try

    End Function

    Private Overloads Function ABWritePLC(ByRef pstrV As Object, ByRef ABValue As Object, Optional ByRef ReadSize As Object = Nothing, Optional ByRef FloatType As Object = Nothing) As Short

        Dim ABFileNum, ABStartAdd, FloatLow, FloatHigh As Integer
        Dim IOVal(220) As Integer
        Dim FTmp As Single
        Dim WT_Ret As Short
        Dim ABFType As Short
        Dim ABSubEl As Integer
        Dim Dtmp As Double
        Dim BoolBit As Double
        Dim WriteData As Object
        Dim ReadTagAddress As String


        ReadTagAddress = pstrV
        If IsNothing(ReadSize) Then ReadSize = 1

        If ReadSize = 0 Then ReadSize = 1
        If IsNothing(FloatType) Then FloatType = False

        If IsDBNull(ReadTagAddress) Then
            Exit Function
        End If
        If ReadTagAddress = "" Then Exit Function

        ReadLockOut = True

        Dim ErLocal As Short

        ErLocal = ParseABAdd(ReadTagAddress, ABFType, ABFileNum, ABStartAdd, ABSubEl)
        If ABFType = 8 Then
            If IsArray(ABValue) Then
                Dim cnt As Short
                Dim m As Short
                m = 1
                For cnt = 1 To ReadSize Step 1
                    FTmp = ABValue(cnt)
                    WT_Ret = DecToLongFloat(FTmp, FloatHigh, FloatLow)
                    If ABDriver.PubPLCType <> EnPLCType.EnPLC5 Then
                        IOVal(m) = FloatLow
                        IOVal(m + 1) = FloatHigh
                    Else
                        IOVal(m) = FloatHigh
                        IOVal(m + 1) = FloatLow
                    End If
                    WriteData = IOVal
                    m = m + 2
                Next
            Else
                FTmp = ABValue
                WT_Ret = DecToLongFloat(FTmp, FloatHigh, FloatLow)
                IOVal(1) = FloatLow
                IOVal(2) = FloatHigh
                WriteData = IOVal
            End If
        Else
            If ABFType = 7 Then
                If IsArray(ABValue) Then
                    Dim cnt As Short
                    For cnt = 1 To ReadSize Step 1
                        Dtmp = ABValue(cnt)
                        SignedIntToLong(Dtmp, BoolBit)
                        ABValue(cnt) = BoolBit
                    Next
                Else
                    Dtmp = ABValue
                    SignedIntToLong(Dtmp, BoolBit)
                    ABValue = BoolBit
                End If
            End If
            WriteData = ABValue
        End If

        WT_Ret = ABWritePLC2(ReadTagAddress, WriteData, ABFType, ABFileNum, ABStartAdd, ABSubEl, ReadSize)
        If WT_Ret <> -1 Then
            If vNumOfWriteRetries > 1 Then
                WT_Ret = ABWritePLC2(ReadTagAddress, WriteData, ABFType, ABFileNum, ABStartAdd, ABSubEl, ReadSize)
                If WT_Ret <> -1 Then
                    If vNumOfWriteRetries > 2 Then
                        WT_Ret = ABWritePLC2(ReadTagAddress, WriteData, ABFType, ABFileNum, ABStartAdd, ABSubEl, ReadSize)
                    End If
                End If
            End If
        End If

        ABWritePLC = WT_Ret

    End Function

    Private Function ABWritePLC2(ByRef pstr As String, ByRef ABValue As Object, ByRef ABMemType As Short, ByRef ABFileNum As Integer, ByRef ABStartAdd As Integer, ByRef ABBit As Integer, ByRef ReadSize As Object) As Short

        Dim WV As Object

        WV = ABValue
        LclReadPLCTcp(0, ReadSize, 1, WV, ABMemType, ABFileNum, ABStartAdd, ABBit)

        ABWritePLC2 = -1

    End Function

	
	Private Function WritePLCString(ByRef pstr As String, ByRef WriteValueStr As String, Optional ByRef ReadSize As Short = 0) As Short

        Dim WV, j As Integer
		
		Dim BitVal As Integer
		Dim BV As Short
		Dim TmpMem() As Byte
		Dim cnt As Integer
		Dim memquan As Integer
		Dim msgstr As String
		Dim ad As Short = 6
		Dim tmpDims() As Object
		Dim WT_ret As Short
		
		If MSComm2.IsOpen = False Then
			MsgBox("Comm port not open")
			WritePLCString = 123
			Exit Function
		End If
		
		StopScan = True
		Wnext = -1
		If ProtectOn = -1 Then
			If DateDiff(DateInterval.Hour, DemoTime, Now) > 2 Then
				msgstr = "DEMO TIMED OUT,  please contact Vender: "
				MsgBox(msgstr)
				Exit Function
			End If
		End If
		
		ReDim TmpMem(300)
		Dim enc As New System.Text.ASCIIEncoding()
		TmpMem = enc.GetBytes(WriteValueStr)
		memquan = enc.GetByteCount(WriteValueStr)
		enc.GetBytes(WriteValueStr)
		
		BV = memquan \ 2 + memquan Mod 2
		
		J = 1
		ReDim tmpDims(200)
		For cnt = 1 To BV Step 1
			WV = TmpMem(cnt * 2 - 2)
			WV = WV * 256
			If ((cnt * 2 - 1) < memquan) Then
				BitVal = TmpMem(cnt * 2 - 1)
			Else
				BitVal = 0
			End If
			tmpDims(J) = WV + BitVal
			J = J + 1
		Next 
		tmpDims(J) = 0
		ReadSize = J
		ad = 0
		
		WT_ret = WritePLC_Mod(pstr, tmpDims, ReadSize, ad)
		
		WritePLCString = WT_ret
		StopScan = False
	End Function
	
	
	Private Function WriteModMulReg_Rtu(ByRef slave As Short, ByRef Add As Object, ByRef values As Object, ByRef NumOfRegs As Short) As Object
		

	End Function
	
	Private Function WriteModReg_Rtu(ByRef slave As Short, ByRef Add As Object, ByRef value As Integer) As Short
		
	End Function
	
	Private Function WriteModRegTCP_Rtu(ByRef slave As Short, ByRef Add As Object, ByRef values As Object, ByRef NumOfRegs As Short) As Short

	End Function
	
	Public Function LongFloatToDec(ByRef dlong1 As Integer, ByRef dlong2 As Integer) As Single
		
		Dim wk As Integer
		Dim powval As Short
		Dim dp As Integer
		Dim BitWeight As Double
		Dim cnt As Short
		Dim PV As Short
		Dim Tot As Single
		Dim LpS As Short
		
		If dlong1 = 0 And dlong2 = 0 Then
			LongFloatToDec = 0
			Exit Function
		End If
		
		Tot = 0
		If (dlong1 And 32768) > 0 Then
			LpS = -1
		Else
			LpS = 1
		End If
		wk = (dlong1 And &H7F80) \ 128
		dp = dlong1 And &H7F
		dp = dp Or &H80
		powval = wk - 127
		For cnt = 0 To 7
			PV = powval - cnt
			wk = dp And 2 ^ (7 - cnt)
			If wk > 0 Then
				BitWeight = 2 ^ PV
				Tot = Tot + BitWeight
			End If
		Next 
		
		For cnt = 0 To 15
			PV = powval - (cnt + 8)
			wk = dlong2 And 2 ^ (15 - cnt)
			If wk > 0 Then
				BitWeight = 2 ^ PV
				Tot = Tot + BitWeight
			End If
		Next 
		
		Tot = Tot * LpS
		LongFloatToDec = Tot
		
	End Function
	
	Private Function ReadFloatPLC(ByRef addr As Object, ByRef ReadValue As Object, Optional ByRef ReadSize As Object = Nothing) As Short

        Dim WT_Ret As Short
		
		If IsNothing(ReadSize) Then ReadSize = 1
		
		ReadFloatPLC = WT_Ret


	End Function
	
	Private Sub ReadMRegResp()

    End Sub

    Private Sub ReadMRegRespmbp()

    End Sub
	
    Private Function readmodregs_wait(ByRef slave As Short, ByRef Address As Object, ByRef NumOfRegs As Short, ByRef ResponseValue As Object, Optional ByRef ioType As Short = 0) As Short

	End Function
	
    Private Function writemodreg_wait(ByRef slave As Short, ByRef Address As Object, ByRef value As Object, ByRef ReadSize As Short) As Short


    End Function
	
    Private Function WritePLC_Mod(ByRef Address As Object, ByRef w_data As Object, Optional ByRef ReadSize As Short = 0, Optional ByRef ioType As Short = 0) As Short


    End Function
	
	Function MakeLRC(ByRef msg As String) As String
		
		' This function computes the LRC for a given message.
		
		
		Dim cnt As Short
		Dim tmpval As Integer
		
		For cnt = 2 To Len(msg) Step 2
			tmpval = tmpval + ValHex(Mid(msg, cnt, 2))
		Next 
		MakeLRC = Strings.Right("00" & Hex(((tmpval * -1)) And &HFF), 2)
		
	End Function
	
	Private Function WriteFloatPLC(ByRef pstr As String, ByRef ABValue As Object, Optional ByRef ReadSize As Object = Nothing) As Short
		
		
		Dim WT_Ret As Short
		
		If IsNothing(ReadSize) Then ReadSize = 1
		
		
		WriteFloatPLC = WT_Ret
	End Function
	
	Public Sub EventComComplete()
		RaiseEvent CommComplete(CModData, MOD_FUNC, RespExpectedRetQuan)
		RaiseEvent CommCompleteEx(CModData, MOD_FUNC, RespExpectedRetQuan, ErrorStr, RespStatus)
	End Sub
	
    Private Function ReadPLCValue(ByRef Address As String, ByRef ResponseValue() As Double, Optional ByRef NumOfRegs As Short = 0, Optional ByRef ioType As Short = 0, Optional ByRef IOIdx As Integer = 0) As Short
		
		Dim vLocal As Object
		
		ReadPLCValue = vLocal
		
	End Function
	
	Private Sub SendToComm(ByRef line1 As String)
        ModemInitMode = True

        MSComm2.ReceivedBytesThreshold = 1

        MSComm2.Write(line1)
	End Sub
	
	Public Sub ClearCommPort()
        MSComm2.DiscardInBuffer()
        MSComm2.DiscardOutBuffer()
	End Sub
	
	Private Function MakeLRCBytes(ByRef num() As Byte, ByRef quan As Short) As Integer
		
        ' This function computes the LRC for a given message.
        Dim tmpval As Integer
        Dim cnt, j As Short
		
		
		j = quan / 2 - 2
		
		For cnt = 0 To j
			tmpval = tmpval + num(cnt)
		Next 
		MakeLRCBytes = (tmpval * -1) And &HFF
		
	End Function
	
	Private Function ReceiveComm() As Object
		
		Dim x As Object
		
		x = MSComm2.ReadByte()
		ReceiveComm = x
		
	End Function
	
	Private Sub ForceModData(ByRef Add As Object, ByRef value As Integer)
		
	End Sub
	
	Private Sub WriteQuePLC(ByRef qBuffAddress As Object, ByRef qBuffValue As Integer)
	End Sub
	
    Private Function TagAddressFromName(ByRef TagName As Object) As Object

        ' This function returns a addressing from a software name 
        On Error Resume Next

        Dim FNum As Object
        FNum = ColTagName(TagName)
        TagAddressFromName = MESS(FNum).REGAB

    End Function
	
	Private Function TagNameFromAddress(ByRef Address As Object) As Object
		
		On Error Resume Next
		
		Dim FNum As Object
		
		FNum = ColTagAddress(Address)
		TagNameFromAddress = MESS(FNum).name
		
	End Function
	
	
	Private Sub WriteQueData()
		
		Dim Wret As Short
		
		If Wret = -1 Then
			StopScan = True
			Wnext = -1
			StopScan = False
			Wnext = 0
		End If
		
	End Sub
	
	Private Sub ReadModSlvResp()
	End Sub
	
	Private Sub RespModSlv_rtu(ByRef Address As Integer, ByRef NumOfRegs As Short, ByRef DataMod As Integer, ByRef WriteType As Boolean, ByRef WModFunc As Short)
	End Sub
	
	Private Function ReadModData(ByRef Address As Object, ByRef MData As Object, Optional ByRef NumOfReg As Short = 0) As Object
		
	End Function
	
    Private Sub IOData(ByRef DataArr() As Object, ByRef Count As Short)

        Dim cnt As Short

        For cnt = 1 To Count
            DataArr(cnt) = CModData(cnt - 1)
        Next

    End Sub
	
End Class
