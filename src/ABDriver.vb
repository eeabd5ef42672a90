Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Imports Microsoft.Win32
Imports System.Xml


Module ABDriver
    Sub CheckKeycodes()
        Dim strCode As String = ""
        ' ProtectOn is 0 only when the file's code equals ProtectCode. A missing or unreadable
        ' codes.xml, or a missing node, leaves strCode unchanged and gives -1.
        ReadXmlnew(strCode)
        If strCode = ProtectCode Then
            ProtectOn = 0
        Else
            ProtectOn = -1
        End If
        ' DemoTime is set whether or not the code matched.
        DemoTime = VB.Now

    End Sub


    Private Sub ReadXmlnew(ByRef code As String)

        Dim xdoc As New XmlDocument
        Dim xNode As XmlNode

        ' With no resolver, DTDs and external entities referenced by codes.xml are not fetched.
        xdoc.XmlResolver = Nothing
        ' Load and parse errors are swallowed, and code keeps the value the caller passed in.
        Try
            ' This relative path is resolved against the current directory, not the executable's
            ' folder.
            xdoc.Load("codes.xml")

            xNode = xdoc.SelectSingleNode("/Keycodes/ABComNet/command")
            If Not xNode Is Nothing Then
                code = xNode.InnerText
                Exit Sub
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub WriteXMLnew()

        Dim xdoc As New XmlDocument
        Dim xNode As XmlNode

        xdoc.XmlResolver = Nothing
        xdoc.Load("codes.xml")

        xNode = xdoc.SelectSingleNode("/Keycodes/ModComNet/command")
        If xNode Is Nothing Then
        Else

            xNode.ChildNodes(0).InnerText = "61043234"
        End If


        xdoc.Save("codes.xml")

    End Sub


    Public Function ParseAdd(ByRef pstr As String, ByRef ABMemType As Short, ByRef ABFileNum As Integer, ByRef ABStartAdd As Integer, ByRef ABBit As Integer, ByRef ABWordIndex As Integer) As Short
        'Output: ABMemType, ABstartadd, ABBit, ABFileNum
        'initialize some values
        Dim XIC As Boolean
        Dim bstr As String
        Dim FileLength As Short
        Dim chr As String
        Dim allowchri As Boolean
        Dim RetVInt As Integer
        Dim Tempstr2 As String
        Dim tempstr As String
        Dim i As Short


        ' Addresses look like "B3:5/2": type letters, file number, ':', element, optional '.word',
        ' optional '/bit'. That example yields type 3, file 3, element 5, bit 2. The result is 94
        ' when no type letters lead the string or the parse fails; otherwise it stays -1.
        ABWordIndex = 0
        ParseAdd = -1

        Try
            Tempstr2 = LTrim(pstr)
            ' Without a colon, the element number is later split into word and bit.
            If InStr(pstr, ":") = 0 Then
                XIC = True
            End If

            FileLength = Len(Tempstr2)
            bstr = ""
            i = 0
            Do
                i = i + 1
                chr = VB.Mid(Tempstr2, i, 1)
                If IsNumeric(chr) = False And chr <> ":" And chr <> " " And i <= FileLength Then
                    bstr = bstr & chr
                Else
                    Exit Do
                End If
            Loop

            If Len(bstr) < 1 Then
                ParseAdd = ERRORPARSEADD
                Exit Function
            Else
                tempstr = bstr
            End If

            ' This keeps the text from the first digit, colon or space onward; i is where the type
            ' letters stopped.
            Tempstr2 = LTrim(VB.Right(LTrim(Tempstr2), FileLength - i + 1))
            FileLength = Len(Tempstr2)

            ''''''''''''''''''''''''''''''
            'start address or file number 
            ''''''''''''''''''''''''''''''
            bstr = ""
            i = 0
            Do
                i = i + 1
                chr = VB.Mid(Tempstr2, i, 1)
                If IsNumeric(chr) = True And chr <> ":" And chr <> " " And i <= FileLength Then
                    bstr = bstr & chr
                Else
                    Exit Do
                End If
            Loop

            ' A file number is recorded only when more text follows it; otherwise ABFileNum keeps
            ' the caller's value, and a number that runs to the end is kept as the element.
            If i < FileLength Then
                allowchri = True
                ABFileNum = VB.Val(bstr)
            Else
                allowchri = False
                If i > FileLength Then i = 0
            End If

            Tempstr2 = LTrim(VB.Right(LTrim(Tempstr2), FileLength - i))
            FileLength = Len(Tempstr2)


            ''''''''''''''''''''''''''''
            'get file number or startadd
            ''''''''''''''''''''''''''
            bstr = ""
            i = 0
            Do
                i = i + 1
                chr = VB.Mid(Tempstr2, i, 1)
                ' Colons and spaces are skipped rather than ending the number. The number stops at
                ' '/', '.', or the end of the string, where Mid returns "".
                If IsNumeric(chr) = True And chr <> "/" And chr <> " " And i <= FileLength Or chr = ":" Or chr = " " Then
                    If chr <> ":" And chr <> " " Then
                        bstr = bstr & chr
                    End If
                Else
                    Exit Do
                End If
            Loop

            If i < FileLength Then
                allowchri = True
                ABStartAdd = VB.Val(bstr)
            Else
                allowchri = False
                ABStartAdd = VB.Val(bstr)
            End If

            'XIC and xio bit address
            If XIC Then
                ' 16 bits per word, so element 37 gives word 2, bit 5.
                RetVInt = ABStartAdd \ 16
                ABBit = ABStartAdd Mod 16
                ABStartAdd = RetVInt
            Else

                If chr = "." Then
                    'load word file
                    If allowchri Then

                        Tempstr2 = LTrim(VB.Right(LTrim(Tempstr2), FileLength - i))
                        FileLength = Len(Tempstr2)

                        ''''''''''''''''''''''
                        'word selection area
                        ''''''''''''''''''''''
                        bstr = ""
                        i = 0
                        Do
                            i = i + 1
                            chr = VB.Mid(Tempstr2, i, 1)
                            If IsNumeric(chr) = True And chr <> "/" And chr <> " " And i <= FileLength Or chr = " " Then

                                If chr <> "/" And chr <> " " Then
                                    bstr = bstr & chr
                                End If

                            Else
                                Exit Do
                            End If
                        Loop

                        If i < FileLength Then
                            allowchri = True
                            ' The word index is stored one higher so that 0 still means no word
                            ' was given; "N7:0.3" yields 4.
                            ABWordIndex = VB.Val(bstr) + 1
                        Else
                            allowchri = False
                            ABWordIndex = VB.Val(bstr) + 1
                        End If

                    End If
                End If


                If allowchri Then
                    'Bit address section if slash exists
                    Tempstr2 = LTrim(VB.Right(LTrim(Tempstr2), FileLength - i))
                    FileLength = Len(Tempstr2)
                    'find bit address
                    bstr = ""
                    i = 0

                    Do
                        i = i + 1
                        chr = VB.Mid(Tempstr2, i, 1)
                        If IsNumeric(chr) = True And chr <> "/" And chr <> " " And i <= FileLength Or chr = "/" Or chr = " " Then
                            If chr <> "/" And chr <> " " Then
                                bstr = bstr & chr
                            End If
                        Else
                            Exit Do
                        End If
                    Loop
                    allowchri = True

                    ABBit = VB.Val(bstr)

                    If allowchri Then
                        ParseAdd = -1
                    Else
                        ParseAdd = ERRORPARSEADD
                    End If
                Else
                    ' 99 marks that no bit part followed.
                    ABBit = 99 'error '''
                End If
            End If

            Select Case UCase(tempstr)
                Case "O"
                    ABMemType = 0
                    ABFileNum = 0
                Case "I"
                    ABMemType = 1
                    ABFileNum = 1
                Case "S"
                    ABMemType = 2
                    ABFileNum = 2
                Case "B"
                    ABMemType = 3
                Case "T"
                    ABMemType = 4
                Case "C"
                    ABMemType = 5
                Case "R"
                    ABMemType = 6
                Case "N"
                    ABMemType = 7
                Case "F"
                    ABMemType = 8
                Case "A"
                    ABMemType = 9
                Case "BCD"
                    ABMemType = 10
                Case "CC"
                    ABMemType = 11
                Case "CCO"
                    ABMemType = 12
                Case "ST"
                    ABMemType = 13
                Case "ST"
                    ABMemType = 14
                Case "ST"
                    ABMemType = 15
                Case Else
                    ABMemType = 3
            End Select
        Catch ex As Exception
            ParseAdd = ERRORPARSEADD
        End Try

    End Function

    Public Function ParseABAdd(ByRef pstr As String, ByRef ABMemType As Short, ByRef ABFileNum As Integer, ByRef ABStartAdd As Integer, ByRef ABBit As Integer) As Short
        'Output: ABMemType, ABstartadd, ABBit, ABFileNum
        'initialize some values
        Dim ABTag As String
        Dim i As Short
        Dim chr As String
        Dim allowchri As Boolean
        Dim bstr As String
        Dim FileLength As Short

        Dim tempstr2 As String

        ' This uses the same grammar as ParseAdd but without the colon-less bit form or '.word'.
        ' The result is -1 only when a bit part was parsed, and it stays 0 otherwise.
        tempstr2 = LTrim(pstr)

        FileLength = Len(tempstr2)

        bstr = ""
        i = 0
        Do
            i = i + 1
            chr = VB.Mid(tempstr2, i, 1)
            If IsNumeric(chr) = False And chr <> ":" And chr <> " " And i <= FileLength Then
                bstr = bstr & chr
            Else
                Exit Do
            End If
        Loop

        ABTag = bstr
        tempstr2 = LTrim(VB.Right(LTrim(tempstr2), FileLength - i + 1))
        FileLength = Len(tempstr2)

        ''''''''''''''''''''''''''''
        'start address or file number
        ''''''''''''''''''''''''''''
        bstr = ""
        i = 0
        Do
            i = i + 1
            chr = VB.Mid(tempstr2, i, 1)
            If IsNumeric(chr) = True And chr <> ":" And chr <> " " And i <= FileLength Then
                bstr = bstr & chr
            Else
                Exit Do
            End If
        Loop

        If i < FileLength Then
            allowchri = True
            ABFileNum = VB.Val(bstr)
        Else
            allowchri = False
        End If

        '''''''''''''''''''''''''''
        'get file number or startadd
        '''''''''''''''''''''''''''
        tempstr2 = LTrim(VB.Right(LTrim(tempstr2), FileLength - i))
        FileLength = Len(tempstr2)
        bstr = ""
        i = 0

        Do
            i = i + 1
            chr = VB.Mid(tempstr2, i, 1)
            If IsNumeric(chr) = True And chr <> "/" And chr <> " " And i <= FileLength Or chr = ":" Or chr = " " Then
                If chr <> ":" And chr <> " " Then
                    bstr = bstr & chr
                End If
            Else
                Exit Do
            End If
        Loop

        If i < FileLength Then
            allowchri = True
            ABStartAdd = VB.Val(bstr)
        Else
            allowchri = False
            ABStartAdd = VB.Val(bstr)
        End If


        If allowchri Then
            'Bit address section if slash exists
            tempstr2 = LTrim(VB.Right(LTrim(tempstr2), FileLength - i))
            FileLength = Len(tempstr2)
            'find bit address
            bstr = ""
            i = 0
            Do
                i = i + 1
                chr = VB.Mid(tempstr2, i, 1)
                If IsNumeric(chr) = True And chr <> "/" And chr <> " " And i <= FileLength Or chr = "/" Or chr = " " Then
                    If chr <> "/" And chr <> " " Then
                        bstr = bstr & chr
                    End If
                Else
                    Exit Do
                End If
            Loop

            allowchri = True
            ABBit = VB.Val(bstr)

            If allowchri Then
                ParseABAdd = -1
            Else
                ParseABAdd = 0
            End If

        Else
            ABBit = 99 'error
        End If

        '''''''''''''''''''''''''''''''
        'find plc named memory typed
        'same mainly so remaining vals can be copied to another file
        'later
        '''''''''''''''''''''''''''''''''
        Select Case UCase(ABTag)
            Case "O"
                ABMemType = 0
                ABFileNum = 0
            Case "I"
                ABMemType = 1
                ABFileNum = 1
            Case "S"
                ABMemType = 2
                ABFileNum = 2
            Case "B"
                ABMemType = 3
            Case "T"
                ABMemType = 4
            Case "C"
                ABMemType = 5
            Case "R"
                ABMemType = 6
            Case "N"
                ABMemType = 7
            Case "F"
                ABMemType = 8
            Case "A"
                ABMemType = 9
            Case "BCD"
                ABMemType = 10
            Case "CC"
                ABMemType = 11
            Case "CCO"
                ABMemType = 12
            Case "ST"
                ABMemType = 13
            Case "ST1"
                ABMemType = 14
            Case "ST2"
                ABMemType = 15
            Case Else
                ABMemType = 3
        End Select

    End Function


    Public Function bit_value(ByRef Byte_value As Short, ByRef place As Short) As Short
        ' Byte_value 5 with place 2 gives 1; with place 1 it gives 0.
        If (Byte_value And (2 ^ place)) > 0 Then
            bit_value = 1
        Else
            bit_value = 0
        End If
    End Function

    Public Sub BitToDec(ByRef BIT As Integer, ByRef Dec As Integer)
        ' BIT 5 gives 32.
        Dec = 2 ^ BIT
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''
    'Add Driver information and Buffer info
    ''''''''''''''''''''''''''''''''''''''''
    Sub SetupABDriver()
        ' These framing strings are variables built at run time. Main builds them as well, and one
        ' of the two must run before any frame is assembled.
        DLESTX = Chr(DLE) + Chr(STX)
        DLEETX = Chr(DLE) + Chr(ETX)
        DLEACK = Chr(DLE) + Chr(ACK)
        Rdone = -1
    End Sub

    ''' <summary>
    ''' nmsg is appended to and never cleared, so the caller supplies any frame prefix. msg may hold
    ''' at most 99 characters because BCCbytes ends at index 100 and one extra byte follows the
    ''' message. An empty msg returns Chr(0) and leaves nmsg unchanged.
    ''' </summary>
    Function MakeBCC(ByRef msg As String, ByRef nmsg As String) As String
        'Inputs msg,nmsg
        'output msg

        Dim i As Short
        Dim temp As String
        Dim BCCSum As Integer

        Dim BCCIntNum As Integer
        Dim ABCRCBytesH As Byte
        Dim ABCRCBytesL As Byte
        Dim BCCbytes(100) As Byte
        Dim bytecount As Short



        bytecount = Len(msg)

        If bytecount > 0 Then
            For i = 1 To bytecount
                temp = Mid(msg, i, 1)
                BCCSum = BCCSum + Asc(temp)
                BCCbytes(i) = Asc(temp)
                nmsg = nmsg & temp

                ' Every DLE is sent twice so the receiver cannot mistake it for a DLE STX or DLE
                ' ETX marker. Only nmsg carries the doubling; the checksum uses the single byte.
                If temp = Chr(DLE) Then
                    nmsg = nmsg & temp
                End If
            Next i

            If CommErrorMode = 1 Then
                ' This is the two's complement of the low byte of the sum. Bytes summing to &H1A3
                ' keep &HA3 (163) and give 256-163 = 93.
                BCCSum = (256 - (BCCSum And &HFF)) And &HFF
                MakeBCC = Chr(BCCSum)
            Else
                ' The payload sits at indices 1..bytecount, and a trailing value 3 (ETX) is placed
                ' at bytecount+1 before the CRC is taken.
                BCCbytes(bytecount + 1) = ETX
                BCCIntNum = Crc.crc_verABVb(BCCbytes, bytecount + 1, ABCRCBytesH, ABCRCBytesL)
                MakeBCC = Chr(ABCRCBytesH) & Chr(ABCRCBytesL)
            End If
        Else
            BCCSum = 0
            MakeBCC = Chr(BCCSum)
        End If

    End Function

    Function MakeBCCBytes2(ByRef msg() As Byte, ByRef nmsg() As Byte, ByRef CurrentmsgLen As Short, ByRef NewnmsgLen As Short, ByRef crch As Byte, ByRef crcl As Byte) As Short

    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''
    'Make checksum checksum
    '  Basically complements the cksum value
    '''''''''''''''''''''''''''''''''''''''''''''''''''
    Function MakeCsBCC(ByRef msg As String) As String
        Dim bytecount As Short
        Dim i As Short
        Dim temp As String
        Dim BCCsum As Integer
        Dim tempstr As String

        bytecount = Len(msg)
        If bytecount > 0 Then

            For i = 1 To bytecount
                temp = Mid(msg, i, 1)
                ' The byte right after a DLE is skipped, so a stuffed DLE DLE pair is summed once,
                ' and so is the byte after a lone DLE. For example "A",DLE,DLE,"B" sums 65+16+66 =
                ' 147 and yields 256-147 = 109.
                If tempstr <> Chr(DLE) Then
                    BCCsum = BCCsum + Asc(temp)
                    If temp = Chr(DLE) Then
                        tempstr = Chr(DLE)
                    End If
                Else
                    tempstr = ""
                End If
            Next i

            BCCsum = (256 - (BCCsum And &HFF)) And &HFF

        Else
            BCCsum = 0
        End If
        MakeCsBCC = Chr(BCCsum)

    End Function


    Sub oSendACK()
    End Sub

    Sub GetINI()
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Delay an amount of time (no interrupts)
    ''''''''''''''''''''''''''''''''''''''''''''
    Sub DelayPre(ByRef preset As Single)

        Dim alpha As DateTime
        Dim delta As Double   'mod May 2002 for Windows XP
        delta = 0
        alpha = VB.Now

        ' preset is in milliseconds. DoEvents lets queued window messages and their handlers run
        ' during the wait, so other code may run before this returns.
        Do Until delta >= preset
            System.Windows.Forms.Application.DoEvents()
            delta = (VB.Now - alpha).TotalMilliseconds
            ' If the clock steps backwards, timing restarts from zero instead of waiting out the
            ' jump.
            If delta < -1 Then
                alpha = VB.Now
                delta = 0
            End If
        Loop

    End Sub

    Function MakeCsBin(ByRef msg() As Byte, ByRef MsgCount As Short) As Short

        Dim BCCsum As Integer
        Dim i As Short

        If MsgCount > 0 Then

            ' msg is read from index 1 here; index 0 and the last two bytes are left out of the
            ' sum.
            For i = 1 To MsgCount - 2 ' do not include last last terminator
                BCCsum = BCCsum + msg(i)
            Next i

            BCCsum = (256 - (BCCsum And &HFF)) And &HFF

        Else
            BCCsum = 0
        End If
        MakeCsBin = BCCsum
    End Function

    Function MakeCsCRCBin(ByRef msg() As Byte, ByRef MsgCount As Short, ByRef crch As Byte, ByRef crcl As Byte) As Integer


        Dim BCCsum As Integer

        If MsgCount > 0 Then
            ' The count passed is MsgCount-1, and crch and crcl are passed by reference as in
            ' MakeBCC.
            BCCsum = Crc.crc_verABVb(msg, MsgCount - 1, crch, crcl)
        Else
            BCCsum = 0
        End If
        MakeCsCRCBin = BCCsum

    End Function

    '''''''''''''''''''''''''''''''''''''
    'ge SystemDirector for WIN9X,Winnt, or XP
    '''''''''''''''''''''''''
    Public Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer

    Public Function SystemDirectory() As String
        Dim lngTempResult As Integer
        Dim getSystemPath As String

        ' If the API call fails the buffer stays all NULs, InStr finds position 1, and the result
        ' is "".
        getSystemPath = New String(vbNullChar, 145)
        lngTempResult = GetSystemDirectory(getSystemPath, 145)
        SystemDirectory = Left(getSystemPath, InStr(getSystemPath, Chr(0)) - 1)

    End Function

    '''''''''''''''''''''''''''''''
    Public g(0 To 10) As Tags
    Public dpath As String
    Public ABResult(0 To 3002) As Short 'broken out results
    Public ResponseValue(0 To 300) As Object
    Public ScanReadEnable As Boolean
    Public NoCTontrolMdbFile As Boolean
    Public NoCTscanIOMdbFile As Boolean
    ''' <summary>
    ''' A value of 1 selects the one-byte sum checksum in MakeBCC; any other value selects the
    ''' two-byte CRC.
    ''' </summary>
    Public CommErrorMode As Short = 1 'ACK, BCC Error
    Public SystemPath As String
    Public DataRespArr(0 To 130, 0 To 52) As Integer

    '''''''''''''''''''''''''''''''
    'Irrelavant to ABCOMTCPE 
    '''''''''''''''''''''''''''''''
    Public PLCErrorList(0 To 100) As Object

    Public Sub Main()
        dpath = ""
        SystemPath = SystemDirectory()
        DLESTX = Chr(DLE) + Chr(STX)
        DLEETX = Chr(DLE) + Chr(ETX)
        DLEACK = Chr(DLE) + Chr(ACK)
        Rdone = -1
        GetINI()
        DemoTime = VB.Now
    End Sub

    'Define variables and constantss for PLCcomm AB driver
    Public ColTagName As New VB.Collection
    Public ColTagAddress As New VB.Collection

    Public Rdone As Short 'if mod current scan >=rate then done
    Public Const DLE As Integer = 16 'allen bradley encoding character
    Public Const STX As Integer = 2
    Public Const ETX As Integer = 3
    Public Const ACK As Integer = 6
    Public Const NAK As Integer = 21
    Public Const ENQ As Short = 5 ' Query
    Public Const ABREADTYPE As Short = 0 ' write message
    Public Const ABWRITETYPE As Short = 1

    'Error Job Status
    Public Const ERRORBCC As Short = 99
    Public Const ERRORSTATUS As Short = 98
    Public Const GOODRESP As Short = -1
    Public Const ERRORTIMEOUT As Short = 97
    Public Const ERRORTAGNAME As Short = 96
    Public Const ERRORREADLOCKOUT As Short = 95
    ''' <summary>
    ''' ParseAdd returns this value when no type letters lead the address or the parse fails.
    ''' </summary>
    Public Const ERRORPARSEADD As Short = 94
    Public Const ERRABREADPLCWAIT As Short = 93
    Public Const ERRABREADPLCWAITTO As Short = 92
    Public Const ERR91 As Short = 91
    Public Const ERR90 As Short = 90
    Public Const ERR89 As Short = 89
    Public Const ERRREADWAITWRITE As Short = 88
    Public DLESTX As String
    Public DLEETX As String
    Public DLEACK As String
    Public sendCnt As Short

    Public Structure Tags
        Dim name As Object ' Tag name
        Dim Address As Integer 'Tag AB adess
    End Structure

    Public Structure SSCAN
        '''''''''''''''''''''
        'Setup Scan Information baed off of v7 changes 
        '''''''''''''''''''''''
        '''''''''
        'Broken out of b(i).
        ''''''''
        Dim WRITE As Short
        Dim REGS As Object
        Dim REGE As Object
        Dim RATE As Short
        Dim quantity As Short
        Dim STRT_OFFSET As Integer
        Dim END_OFFSET As Integer
        Dim MOD_FUNC As Short
        Dim group As Short
        Dim GroupScanOn As Short
        Dim FloatType As Short
        Dim MemType As Short
        Dim FileNum As Integer
        Dim StartAdd As Integer
        Dim BIT As Integer
        Dim WordSize As Integer 'Word Size
    End Structure

    Public Scan_Rate(0 To 1000) As SSCAN

    Public Structure SMESS
        Dim name As Object
        Dim REG As Object
        Dim REGAB As Object 'same as tag
        Dim Scale2 As Double
        Dim Offset As Double
        Dim DataType As Object
        Dim DataTypeNum As Short
    End Structure
    Public MESS(0 To 2000) As SMESS ' after scan by number assign val


    Public PLCAdd As Short
    Public PLCNode As Short

    'Added for Setting PLCType
    Public PubPLCType As ABComTCPe.EnPLCType 'xsc300, 600
    Public Const ioError As Short = 9666
    'Was RWDoneCnt
    Public RWdoneCnts As Short
    'Load all errors into a list
    '''''''''''''''''''''''''''''''''
    'Irrelavant an can not find asscociated PLC error let's define PLC error
    '''''''''''''''''''''''''''''''''
    Public GInfoIndex As Short
    Public GInfo As Short
    '''''''''''''''''''''''''''''''''
    'irrrelevant
    Public TNS As Integer
    Public ReturnedTNS As Integer
    Public vNumOfReadRetries As Short
    Public vNumOfWriteRetries As Short
    Public ReadPending As Short
    Public WritePending As Short
    Public StopScan As Boolean
    Public pReadSize As Short
    Public pABMemType As Short
    Public pABStartAdd As Integer
    Public pABFileNum As Integer
    Public pABBit As Integer
    Public pABWordIndex As Integer
    Public pFloatType As Short
    Public pPstr As String

    'Added to support XSC
    Public RWdoneTimer As Date
    'KeyCode Check for Beta flavor
    Public ProtectOn As Short
    Public DemoTime As Object
    Private Const ProtectCode As String = "6334613"


    'Scan Info end code required since the next scan key word could be the end of a scan list
    '//////////////////////////////////////////////////////
    Public Const GOODPLCWRITE As Short = 1
    Public Const BADPLCWRITE As Short = 0
    Public PLCErrorCnt As Short
    Public PLCLastTransStat As Short

    Public Scan_list_cnt As Object

    'irrelevant
    Public MESS_LIST_CNT As Object
    Public Wnext As Short 'write buffer
    Public Rnext As Short  'read buffer
    Public CntACK As Short   'count of received acks
    Public CntDisplay As Short   'count to displaying screen string
    Public CNTResp As Short    'count number of responses from sends
    Public ReadLoopCnt As Short  'read time interval to dec delay
    Public ReadLockOut As Short  'sets if a send has occured and is waiting
    'for response
    '/////////////


    Public CommPort As Short

    Public StartProc As Double
    Public EndProc As Double
    Public RespTIme As Double
    Public RespTIme22 As Double
    Public RespTIme33 As Double
    Public RespTIme44 As Double
    Public RespTIme55 As Double
    Public RespTIme66 As Double
    Public RespTIme77 As Double
    Public RespTIme88 As Double
    Public RespTIme99 As Double
    Public StartDisplay As Short


    'Make cs in DEC in to parts of a long
    'Input LongFloat1,LongFloat1 (1.0,65536)
    'Output Dec(2.0)


    Public Function LongFloatToDecM(ByRef dlong1 As Integer, ByRef dlong2 As Integer) As Single
        Dim result As Integer
        Dim ExpVal As Integer
        Dim MantNum As Integer
        Dim RunCnt As Short
        Dim sign As Short
        Dim PowVa As Double
        Dim BITPow As Short
        Dim ExpSign As Short

        ' dlong1 holds the sign in bit 15, the exponent biased by 127 in bits 14-7, and the top 7
        ' mantissa bits. dlong2 holds the low 16 mantissa bits. So 1.0 is dlong1 = &H3F80, dlong2
        ' = 0, and 2.0 is dlong1 = &H4000. When both words are zero the result is 0.
        If dlong1 = 0 And dlong2 = 0 Then
            LongFloatToDecM = 0
            Exit Function
        Else
            LongFloatToDecM = 0
        End If

        If (dlong1 And 32768) > 0 Then
            sign = -1
        Else
            sign = 1
        End If

        ExpVal = (dlong1 And 32640) \ 128
        MantNum = dlong1 And 127
        ' This restores the implied leading 1 above the 7 stored mantissa bits, so MantNum is
        ' 128..255.
        MantNum = MantNum Or 128
        ExpSign = ExpVal - 127

        'float =mantissa*2^Exponent
        For RunCnt = 0 To 7
            ' Each set mantissa bit adds 2^(ExpSign - position); bit 7 of MantNum is worth
            ' 2^ExpSign. For &H4000, ExpSign is 1 and the result is 2.
            BITPow = ExpSign - RunCnt
            result = MantNum And (2 ^ (7 - RunCnt))
            If result > 0 Then
                PowVa = (2 ^ (BITPow))
                LongFloatToDecM = LongFloatToDecM + PowVa
            End If
        Next RunCnt

        For RunCnt = 0 To 15
            ' The low word continues the mantissa, so its bit 15 is worth 2^(ExpSign-8).
            BITPow = ExpSign - (RunCnt + 8)
            result = dlong2 And (2 ^ (15 - RunCnt))
            If result > 0 Then
                PowVa = (2 ^ (BITPow))
                LongFloatToDecM = LongFloatToDecM + PowVa
            End If
        Next RunCnt
        LongFloatToDecM = LongFloatToDecM * sign

    End Function

    'Take CS convert to long in BCC
    'Input LastByte(2), nmsg(contains preceding DLE),MsgCount(7)
    'output nmsg(added BCC value and preceding DLE)

    Public Function MakeBCCBin(ByRef msg() As Byte, ByRef MsgCount As Short, ByRef nmsg() As Byte, ByRef nmsgCnt As Short) As Short
        '    Inputs msg,nmsg,msgCount
        '    Output nmsg,nmsgCnt

        Dim i As Short
        Dim BCCSum As Integer

        ' nmsg(1) is left to the caller, so msg(1) is neither copied nor summed. Copying starts at
        ' msg(2), and nmsgCnt ends on the last index written.
        nmsgCnt = 1
        If MsgCount > 0 Then
            For i = 2 To MsgCount
                nmsgCnt = nmsgCnt + 1
                BCCSum = BCCSum + msg(i)
                nmsg(nmsgCnt) = msg(i)
                ' A DLE is written twice into nmsg but summed once, so the checksum matches the
                ' unstuffed data.
                If msg(i) = DLE Then
                    nmsgCnt = nmsgCnt + 1
                    nmsg(nmsgCnt) = msg(i)
                End If

            Next i

            BCCSum = (256 - (BCCSum And &HFF)) And &HFF
        Else
            BCCSum = 0
        End If
        MakeBCCBin = BCCSum

    End Function

    Public Function DecToLongFloat(ByRef Dec As Single, ByRef dlong1 As Integer, ByRef dlong2 As Integer) As Short
        Dim ABSAdec As Object
        Dim logb2 As Double
        Dim Exponent As Short
        Dim Ssintpart As Decimal
        Dim Sdecpart As Object
        Dim Sbincount As Integer
        Dim i As Short
        Dim Sint1 As Integer
        Dim Sradint As Integer
        Dim Sfrac1 As Integer

        ' Zero must return early because Log(0) is negative infinity. The function result is never
        ' assigned, so it always returns 0; the output is only in dlong1 and dlong2.
        If Dec = 0 Then
            dlong1 = 0
            dlong2 = 0
            Exit Function
        End If

        'Get the absolute datatypes
        ABSAdec = System.Math.Abs(CDec(Dec))
        'Get the log of the number in binary
        logb2 = Math.Log(CDbl(ABSAdec)) / Math.Log(2)
        'Exponent = integer part of the log2
        Exponent = CShort(Int(logb2))

        'Cal for base 128 format
        'for expon first octet
        Sbincount = Exponent + 127
        ' Exponent+127 is shifted into bits 14-7 of the high word. For 2.0 this gives
        ' (1+127)*128 = 16384 = &H4000.
        Sbincount = Sbincount * 128 'convert for HD

        Ssintpart = Int(CDbl(ABSAdec)) 'get the integer part of number
        'sdecpart= decimal part
        Sdecpart = ABSAdec - Ssintpart
        ' This produces 23-Exponent fraction bits, so Sint1 becomes a 24-bit integer with its top
        ' set bit at bit 23. Further fraction bits are dropped, not rounded.
        For i = 1 To 23 - Exponent 'to get 24 significant bits
            Sdecpart = Sdecpart * 2.0
            Sfrac1 = Sfrac1 * 2 + Int(CDbl(Sdecpart))  'sfrac1 is next part of mant
            Sdecpart = Sdecpart - Int(CDbl(Sdecpart))
        Next i

        'Sint1 is int part * 2 ^ number of significant expontn figurs
        ' From 2^24 up the loop does not run and the integer part is shifted right instead.
        Sint1 = CInt(Int(Ssintpart * (2 ^ (23 - Exponent))))
        Sint1 = Sint1 + Sfrac1
        'i want to get the next octet so take this and the frac part
        'and shift it down then multiply by hex val
        'get the leftmost octet

        Sradint = Sint1 And &HFF0000
        ' Bits 22-16 of the 24-bit mantissa move down to the low 7 bits. For 2.0, Sint1 =
        ' &H800000, which leaves Sradint 0 after the next mask, dlong1 = &H4000 and dlong2 = 0.
        Sradint = Sradint \ 65536 'for >300HD
        'take the next and shift down for group 2
        'Left word also

        Sfrac1 = Sint1 And &HFFFF 'mant
        ' The mask drops bit 23, the implied leading 1 that LongFloatToDecM adds back.
        Sradint = Sradint And &H7F 'cut off expon

        'Cut off expn before
        dlong1 = Sbincount Or Sradint 'for signed
        dlong2 = Sfrac1
        If Dec < 0 Then
            ' The sign goes only into bit 15; all other bits describe the magnitude.
            dlong1 = dlong1 Or &H8000
        End If

    End Function

    Public Sub ReadAlarmsDB()

    End Sub

    Public Sub ReadScanDB()
    End Sub


    Public Sub LongToSIgnedInt(ByRef Lng1 As Object, ByRef SgnIntr As Object)

        ' &HFFFF becomes -1.
        If Lng1 > &H7FFF Then SgnIntr = Lng1 - &H10000 Else SgnIntr = Lng1

    End Sub


    Public Sub SignedIntToLong(ByRef SgnIntr As Object, ByRef Lng1 As Object)

        ' -1 becomes &HFFFF (65535).
        If SgnIntr < &H0 Then Lng1 = &H10000 + SgnIntr Else Lng1 = SgnIntr

    End Sub

    ' turn binary stream to ascii
    'input num, quan count,mesg
    'output msg
    Public Sub CBinaryToAsc(ByRef num() As Byte, ByRef quan As Short, ByRef msg As String)
        Dim i As Short

        ' Output starts with ':', and each of num(1..quan) follows as two uppercase hex digits;
        ' {&H0A, &HFF} gives ":0AFF".
        msg = ":"
        For i = 1 To quan
            msg = msg & VB.Right("00" & Hex(num(i)), 2)
        Next i

    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''
    'Replies to Queries, Modbus - FunctionCode 3
    'MAKE Messages, MODBUS - Function Code 16
    'Code will encode values in binary ASCII
    '''''''''''''''''''''''''''''''''''''''''''''
    Public Sub CAscToBinary(ByRef num() As Byte, ByRef quan As Short)
        Dim i As Short, j As Short
        Dim v As Byte
        Dim tempstr As String
        ' quan must be even, since each pass reads num(i) and num(i+1). Decoded bytes are written
        ' from num(0) onward, behind the read position, so no pair is overwritten before it is
        ' read; "0A" in num(1..2) becomes num(0) = 10.
        For i = 1 To quan Step 2
            tempstr = Chr(num(i)) & Chr(num(i + 1))
            v = ValHex(tempstr)
            num(j) = v

            j = j + 1
        Next i
    End Sub

    ' value of a hex string
    Function ValHex(ByRef h As String) As Integer
        Dim i As Short, mult As Integer, v As Integer

        mult = 1
        ' Digits are weighed right to left, so "1F" gives 15 + 1*16 = 31. No character is
        ' validated.
        For i = Len(h) To 1 Step -1
            v = v + ValHexCh(Mid(h, i, 1)) * mult
            mult = mult * 16
        Next i
        ValHex = v
    End Function

    ' Value of hex digit
    Function ValHexCh(ByRef h As String)
        ' Only digits and uppercase A-F map correctly; "F" gives 70-55 = 15.
        If h > "@" Then
            ValHexCh = Asc(h) - 55
        Else
            ValHexCh = Asc(h) - 48
        End If
    End Function


End Module
