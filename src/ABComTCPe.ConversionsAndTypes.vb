Imports System.Drawing
Imports System
Imports System.Windows.Forms

Partial Public Class ABComTCPe
    Inherits System.Windows.Forms.UserControl

#Region "Properties"
#End Region

	'Holds the strings for displaying errormessage while editing control properties at design time

	'Structured array for storing the modbus data that is being send/received
#Region "Private Methodes"
    '********************************************************************************
    'Buffer control section
	Private Sub RespModSlv_rtuFMTR(ByRef DeviceAddress As Short, ByRef Address As Integer, ByRef NumOfRegs As Short, ByRef DataMod As Integer, ByRef WriteType As Boolean, ByRef WModFunc As Short, ByRef LclModFuncEx As Short)
	End Sub

	Private Function GetByte(ByRef CByteVal() As Byte, ByRef NumOfBytes As Short) As Short

	End Function
#End Region
#Region "public Methodes"
	Private Function ReadData(ByRef idx As Short) As Double
		'Read data from global variable array
		ReadData = CModData(idx)
	End Function

	'********************************************************************************
	'The following methods are used with ControlStudio


	Public Function ReadErrors() As String
		ReadErrors = ErrorStr
	End Function
#End Region

    '********************************************************************************
    'Calculations section

	Public Function DecToLongFloat(ByRef Dec As Single, ByRef dlong1 As Integer, ByRef dlong2 As Integer) As Short
		' Packs a Single into two 16-bit words in IEEE 754 single layout: dlong1 holds the sign
		' (bit 15), the exponent biased by 127 (bits 7-14) and the top 7 fraction bits, and dlong2
		' holds the low 16 fraction bits. For example, 1.0 gives dlong1 = 16256 and dlong2 = 0.
		' Zero gives two zero words.
		Dim Log2Val As Double
		Dim ExpVal As Integer
		Dim Fraction As Object
		Dim AbsVal As Object
		Dim BitIdx As Short
		Dim IntPart As Decimal, Combined, HighPart, LowPart As Integer
		Dim ExpShort As Short
		Dim Mantissa As Integer
		If Dec = 0 Then
			dlong1 = 0
			dlong2 = 0
		Else
			AbsVal = System.Math.Abs(CDec(Dec))
			Log2Val = System.Math.Log(CDbl(AbsVal)) / System.Math.Log(2)
			ExpShort = CShort(Int(Log2Val))
			ExpVal = ExpShort + 127
			' Multiplying by 128 shifts the biased exponent up to bit 7 of the high word.
			ExpVal = ExpVal * 128
			IntPart = Int(CDbl(AbsVal))
			Fraction = AbsVal - IntPart
			Dim Shifted As Object
			Dim Remainder As Object = Fraction
			' For magnitudes below 1 the exponent is negative, so this loop runs more than 23
			' times.
			For BitIdx = 1 To 23 - ExpShort
				Remainder = Remainder * 2.0
				Mantissa = Mantissa * 2 + Int(CDbl(Remainder))
				Remainder = Remainder - Int(CDbl(Remainder))
			Next
			' From 2^24 up the loop does not run and the integer part is shifted right instead,
			' dropping its low bits, so Combined always has its top set bit at bit 23.
			Shifted = Int(IntPart * 2 ^ (23 - ExpShort))
			Combined = Shifted + Mantissa
			HighPart = Combined And 16711680
			HighPart = HighPart \ 65536
			LowPart = Combined And 65535
			' Masking with 127 drops the implied leading 1 bit, which the format does not store.
			HighPart = HighPart And 127
			dlong1 = ExpVal Or HighPart
			dlong2 = LowPart
			If Dec < 0 Then
				dlong1 = dlong1 Or 32768
			End If
		End If
	End Function

	''' <summary>
	''' Byte 0 is the most significant byte. UnsignedLong receives 0 to 4294967295, and the return
	''' value is the same bits read as two's complement, so bytes 255,255,255,254 give 4294967294
	''' and -2.
	''' </summary>
	Public Function ByteToLong(ByRef ByteArr() As Byte, ByRef UnsignedLong As Double) As Integer
		Dim Pow8 As Double = 256
		Dim Pow16 As Double = 65536
		Dim Pow24 As Double = 16777216
		Dim Pow32 As Double = 4294967296
		Dim SignedVal As Double
		Dim Byte3 As Double = ByteArr(3)
		Dim Byte2 As Double = ByteArr(2) * Pow8
		Dim Byte1 As Double = ByteArr(1) * Pow16
		Dim Byte0 As Double = ByteArr(0) * Pow24
		Dim Total As Double = Byte0 + Byte1 + Byte2 + Byte3
		If (ByteArr(0) And 128) <> 0 Then
			SignedVal = Total - Pow32
		Else
			SignedVal = Total
		End If
		UnsignedLong = Total
		ByteToLong = CInt(SignedVal)
	End Function

	''' <summary>
	''' Writes four bytes starting at StartByteIndex, so the array must reach StartByteIndex + 3.
	''' The low word comes first and the high word second, each with its high byte first. For
	''' example, &amp;H12345678 becomes &amp;H56, &amp;H78, &amp;H12, &amp;H34.
	''' </summary>
	Public Sub LongToByte(ByRef LongVar As Integer, ByRef ByteArr() As Byte, ByRef StartByteIndex As Short)
		Dim Pow8 As Double = 256
		Dim Pow16 As Double = 65536
		Dim Pow24 As Double = 16777216
		Dim Pow32 As Double = 4294967296
		Dim Value As Double = LongVar
		Dim UnsignedVal As Double
		If Value < 0 Then
			UnsignedVal = Value + Pow32
		Else
			UnsignedVal = Value
		End If
		Dim Work As Double = UnsignedVal / Pow24
		Dim Digit As Double = Fix(Work)
		ByteArr(StartByteIndex + 2) = CByte(Digit)
		Dim Part As Double = Digit * Pow24
		Work = UnsignedVal - Part
		Digit = Work / Pow16
		Part = Fix(Digit)
		ByteArr(StartByteIndex + 3) = CByte(Part)
		Dim Product As Double = Part * Pow16
		Work = Work - Product
		Digit = Work / Pow8
		Part = Fix(Digit)
		ByteArr(StartByteIndex + 0) = CByte(Part)
		Product = Part * Pow8
		Dim LowByte As Double = Work - Product
		ByteArr(StartByteIndex + 1) = CByte(LowByte)
	End Sub

	''' <summary>
	''' Puts the high word at StartByteIndex and the low word at the next index, each 0 to 65535.
	''' For example, -1 gives 65535, 65535.
	''' </summary>
	Public Sub LongToUInteger(ByRef LongVar As Integer, ByRef UIntegerArr() As Integer, ByRef StartByteIndex As Short)
		Dim Pow16 As Double = 65536
		Dim Pow32 As Double = 4294967296
		Dim Value As Double = LongVar
		Dim UnsignedVal As Double
		If Value < 0 Then
			UnsignedVal = Value + Pow32
		Else
			UnsignedVal = Value
		End If
		Dim Work As Double = UnsignedVal / Pow16
		Dim HighWord As Double = Fix(Work)
		Dim Part As Double = HighWord * Pow16
		Work = UnsignedVal - Part
		UIntegerArr(StartByteIndex) = CInt(HighWord)
		UIntegerArr(StartByteIndex + 1) = CInt(Work)
	End Sub

	''' <summary>
	''' Maps -32768..32767 onto the 16-bit unsigned range, so -1 becomes 65535.
	''' </summary>
	Public Sub SignedIntToLong(ByRef SgnIntr As Object, ByRef Lng1 As Integer)
		If SgnIntr < 0 Then
			Lng1 = 65536 + SgnIntr
		Else
			Lng1 = SgnIntr
		End If
	End Sub

	''' <summary>
	''' Inverse of SignedIntToLong: values above 32767 are read as 16-bit two's complement, so 65535
	''' becomes -1.
	''' </summary>
	Public Sub LongToSIgnedInt(ByRef Lng1 As Object, ByRef SgnIntr As Integer)
		If Lng1 > 32767 Then
			SgnIntr = Lng1 - 65536
		Else
			SgnIntr = Lng1
		End If
	End Sub

	''' <summary>
	''' Folds 0 to 4294967295 into the signed 32-bit range, so 4294967295 becomes -1.
	''' </summary>
	Public Function UnsignedToLong(ByVal Value As Double) As Long
		If Value <= 2147483647 Then
			UnsignedToLong = CLng(Value)
		Else
			UnsignedToLong = CLng(Value - 4294967296)
		End If
	End Function

	''' <summary>
	''' Keeps the low 31 bits and sets the sign when bit 31 is set, so 4294967295 becomes -1.
	''' </summary>
	Public Sub DLongToSIgnedInt(ByRef Lng1 As Object, ByRef SgnIntr As Long)
		Dim Masked As Long = Lng1 And &H7FFFFFFF
		If Lng1 >= 2147483648L Then
			SgnIntr = Masked Or -2147483648L
		Else
			SgnIntr = Masked
		End If
	End Sub

    '********************************************************************************
    'Public variables, structures and enumerations

	Public Delegate Sub AddressChangeEventHandler()
	Public Delegate Sub ComHandshakingChangeEventHandler()
	Public Delegate Sub CommCompleteEventHandler(ByVal MdataMess As Object, ByVal ModNumType As Integer, ByVal MessQuan As Short)
	Public Delegate Sub CommCompleteExEventHandler(ByVal CModData As Object, ByVal ModNumType As Integer, ByVal RegQuan As Short, ByVal ErrorStr As String, ByVal RespStatus As Short)
	Public Delegate Sub CommEventModemEventHandler(ByVal Eventstr As String, ByVal ModemData As Object, ByVal ModemDataStatus As Boolean)
	Public Delegate Sub CommPortChangeEventHandler()
	Public Delegate Sub CommRecBytesEventHandler(ByVal MdataMess As Object, ByVal MessQuan As Short)
	Public Delegate Sub CommSendBytesEventHandler(ByVal MdataMess As Object, ByVal MessQuan As Short)
	Public Delegate Sub DTREnableChangeEventHandler()
	Public Delegate Sub DblClickEventHandler(ByVal Sender As Object, ByVal e As System.EventArgs)

	''' <summary>
	''' Values are zero-based, so COM1 is 0.
	''' </summary>
	Public Enum EnCommPorts As Integer
		COM1 = 0
		COM2 = 1
		COM3 = 2
		COM4 = 3
		COM5 = 4
		COM6 = 5
		COM7 = 6
		COM8 = 7
	End Enum

	Public Enum EnHandshake As Integer
		comNone = 0
		comXOnXoff = 1
		comRTS = 2
		comRTSXOnXOff = 3
	End Enum

	Public Enum EnModBusMode As Integer
		Rtu = 1
		Ascii = 2
		SlaveRtu = 3
		SlaveAscii = 4
	End Enum

	Public Enum EnPLCType As Integer
		EnSLC500 = 1
		EnMicroLogix = 2
		EnPLC5 = 3
		EnUltra5000 = 4
		EnControlLogix = 5
	End Enum

	Public Enum EnRS485Mode As Integer
		OFF = 0
		RTS = 1
		DTR = 2
		Mode3 = 3
		Mode4 = 4
	End Enum

	Public Delegate Sub EnabledChangeEventHandler()
	Public Delegate Sub InitPropertiesEventHandler(ByVal Sender As Object, ByVal e As System.EventArgs)
	Public Delegate Sub ModBusModeChangeEventHandler()
	Public Delegate Sub NumOfReadRetriesChangeEventHandler()
	Public Delegate Sub NumOfWriteRetriesChangeEventHandler()
	Public Delegate Sub PLCTypeChangeEventHandler()
	Public Delegate Sub PortOpenChangeEventHandler()
	Public Delegate Sub RS485ModeChangeEventHandler()
	Public Delegate Sub RTSEnableChangeEventHandler()
	Public Delegate Sub SettingsChangeEventHandler()

	Public Structure WordOrderStruct
		Public ioWord As Short
		Public ioDWord As Short
		Public ioFloatHighByteFirst As Short
		Public ioFloatLowByteFirst As Short
		Public ioDFloatHighByteFirst As Short
		Public ioDFloatLowByteFirst As Short
		Public ioString As Short
	End Structure

	Public Enum enIODataType As Integer
		ioWord = 0
		ioDWord = 1
		ioFloatHighByteFirst = 2
		ioFloatLowByteFirst = 3
		ioDFloatHighByteFirst = 4
		ioDFloatLowByteFirst = 5
		''' <summary>
		''' ioString (6) sorts before ioBoolean (7). The scaled types start at 20.
		''' </summary>
		ioBoolean = 7
		ioString = 6
		ioScaledWord = 20
		ioScaledDWord = 21
		ioScaledFloat = 22
		ioScaledDFloat = 23
		ioScaledString = 24
	End Enum

	''' <summary>
	''' These values equal ioFloatHighByteFirst and ioFloatLowByteFirst in enIODataType.
	''' </summary>
	Friend Enum enWordOrder As Integer
		HighByteFirst = 2
		LowByteFirst = 3
	End Enum

#Region "TCP"


	Public Sub TCPconnect()
		tcpip.clientConnect(m_IPaddress, m_TCPport)
		' The session is opened only after the TCP client has connected.
		OpenSLC505session()
	End Sub

	Public Sub TCPClose()
		tcpip.clientClose()

	End Sub


#End Region

	Private Sub MSComm2_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles MSComm2.DataReceived
	End Sub

	Private Sub MSComm2_PinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles MSComm2.PinChanged
	End Sub

End Class
