Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Net.NetworkInformation

''' <summary>
''' Checks this machine's network adapter addresses against codes stored in a text file in the
''' support folder. Ez_AuthMain returns early once bgEzAuthIsPass is set. Otherwise EzAuth_GetMacAdd
''' fills up to three adapter strings, and EzAuth_ChkMacAdd tries each in turn: it reads that
''' adapter's field from ezauth.txt, splits it by position and passes the 13-character part to
''' Ez_GetAuthCode_ChkAuth. That method decodes fields embedded in the code, recomputes an
''' eight-character value with Ez_GetAuthCode from the adapter string and those fields, and checks a
''' year-month window whose lower bound is kept in ezcp.txt. For one decoded value, a second
''' checksum from Ez_GetAuthCode_DvbExpdate must also match. Module-level fields carry the decoded
''' parts and a growing trail of stage results between these calls, so the calls depend on running
''' in this order.
''' </summary>
Module EzAuth

    ''' <summary>
    ''' Compared numerically with "20" plus the two-digit year from the auth field, so "08" or later
    ''' passes (2008 &gt;= 2008). It is also the year decoded when an auth code's second character
    ''' is "X".
    ''' </summary>
    Private Const sgEzAuth_DrvVerDate As String = "2008"
    ''' <summary>
    ''' Adapter strings in the form "00-MA-xx-xx-xx-xx", filled by EzAuth_GetMacAdd. With fewer than
    ''' three adapters the later slots repeat an earlier one, so EzAuth_ChkMacAdd may test the same
    ''' adapter more than once.
    ''' </summary>
    Public sgEzAuth_MacAdd1 As String
    Public sgEzAuth_MacAdd2 As String
    Public sgEzAuth_MacAdd3 As String

    ''' <summary>
    ''' Bit matrices written by Ez_GetAuthCode. Rows start at 1, and columns 1 to 8 each hold one
    ''' binary digit; index 0 in either dimension is never written. Rows in use are A and B 1–10, C
    ''' 1–3, D 1–5, E 1–2 and F 1–3, which makes 33 rows in all.
    ''' </summary>
    Private iMaTricA(10, 8) As Integer
    Private iMaTricB(10, 8) As Integer
    Private iMaTricC(3, 8) As Integer
    Private iMaTricD(5, 8) As Integer
    Private iMaTricE(2, 8) As Integer
    Private iMaTricF(3, 8) As Integer

    Private bMaTricA(11, 8) As Boolean
    Private bMaTricB(20, 8) As Boolean
    ''' <summary>
    ''' Base folder for both data files: "\support" is appended to reach ezauth.txt and "/support"
    ''' to reach ezcp.txt.
    ''' </summary>
    Public sgEzCadAuth_AppPath As String
    Public sCadIntVer_ForAuth As String
    ''' <summary>
    ''' Trail of stage results. Ez_AuthMain seeds it with "1", and each later check appends "0" on
    ''' success or "1", "E", "F" or "100000" on failure, so the string shows how far the last
    ''' attempt got.
    ''' </summary>
    Public sChkAuthErrCode As String
    Public dtID_CreateTime As Date
    Private sChkCode As String
    Private sChkCode_2 As String
    ''' <summary>
    ''' Filled from characters 14–15 and 16–23 of the matched auth field, and overwritten on every
    ''' candidate attempt.
    ''' </summary>
    Public sgEzAuth_DvbExpDate As String
    Public sgEzAuth_ForDvbChk_Code As String
    ''' <summary>
    ''' Decoded pieces of the last code passed to Ez_GetAuthCode_ChkAuth. EzAuth_ChkMacAdd reads
    ''' them afterwards as inputs to the extra checksum.
    ''' </summary>
    Public sgEzAuth_sRandan As String
    Public sgEzAuth_sCadVer As String
    Public sgEzAuth_sMacAdd As String
    Public sgEzAuth_sAvDate As String

    ''' <summary>
    ''' Diagnostic routine. It shows the host name, domain, and each IPv4 adapter's description and
    ''' physical address in message boxes, while index and MTU go only to the console. It touches
    ''' none of the module's fields.
    ''' </summary>
    Sub DisplayIPv4NetworkInterfaces()

        Dim nics As System.Net.NetworkInformation.NetworkInterface() = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
        Dim properties As System.Net.NetworkInformation.IPGlobalProperties = System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties()
        Dim ipProperties As System.Net.NetworkInformation.IPInterfaceProperties
        Dim nic As System.Net.NetworkInformation.NetworkInterface
        Dim ipProperties4 As System.Net.NetworkInformation.IPv4InterfaceProperties


        Console.WriteLine("IPv4 interface information for {0}.{1}", _
                          properties.HostName, properties.DomainName)

        MsgBox("IPv4 interface information for Host Name : " & properties.HostName.ToString & " domain Name : " & properties.DomainName.ToString)

        For Each nic In nics
            ' Only display information for interfaces that support IPv4.
            If nic.Supports(System.Net.NetworkInformation.NetworkInterfaceComponent.IPv4) = False Then
                Continue For
            End If

            Console.WriteLine()
            Console.WriteLine(nic.Description)
            MsgBox(nic.Description)
            Console.WriteLine(String.Empty.PadLeft(nic.Description.Length, "="c))
            ' PhysicalAddress.ToString gives the hex digits without separators.
            MsgBox(nic.GetPhysicalAddress.ToString)


            ipProperties = nic.GetIPProperties()
            ipProperties4 = ipProperties.GetIPv4Properties()

            ' GetIPv4Properties can return Nothing for an adapter without IPv4 settings; the loop
            ' then skips that adapter's index and MTU.
            If ipProperties4 Is Nothing Then
                Console.WriteLine("No IPv4 information is available for this interface.")
                Continue For
            End If

            Console.WriteLine("  Index ............................. : {0}", _
                               ipProperties4.Index)

            Console.WriteLine("  MTU ............................... : {0}", _
                              ipProperties4.Mtu)

        Next
    End Sub

    Public Function Ez_AuthMain() As Boolean
        ' Once any earlier call has set bgEzAuthIsPass, the adapter scan and file reads no longer
        ' run.
        If bgEzAuthIsPass Then
            Ez_AuthMain = True
            Exit Function
        Else
            Ez_AuthMain = False
            ' Starts a fresh trail. EzAuth_ChkMacAdd later cuts it back to two characters between
            ' candidates.
            sChkAuthErrCode = "1"
            EzAuth_GetMacAdd()
            ' An empty first slot means no IPv4 adapter reported a 12-digit physical address. The
            ' message then shows the trail followed by "0000", e.g. "10000".
            If sgEzAuth_MacAdd1 = "" Then
                MsgBox("Ezcad 尚未註冊,聯絡範例科技 error code : " & sChkAuthErrCode & "0000")
                Exit Function
            Else
                Ez_AuthMain = EzAuth_ChkMacAdd()
            End If

        End If

    End Function

    ''' <summary>
    ''' Tries the three adapter slots in order and stops at the first that passes. Each attempt
    ''' reads that adapter's auth field and runs Ez_GetAuthCode_ChkAuth. If the decoded
    ''' sgEzAuth_sAvDate is "5012", it also needs the Ez_GetAuthCode_DvbExpdate checksum and the
    ''' year test. Success sets both the return value and bgEzAuthIsPass.
    ''' </summary>
    Private Function EzAuth_ChkMacAdd() As Boolean

        EzAuth_ChkMacAdd = False

        Dim bAuthOk As Boolean
        Dim sACode As String
        Dim sEzMacAdd As String
        Dim iL As Integer
        Dim sMacAdd_1 As String = sgEzAuth_MacAdd1
        Dim sMacAdCompau_1 As String
        Dim sMacAdd_2 As String = sgEzAuth_MacAdd2
        Dim sMacAdCompau_2 As String
        Dim sMacAdd_3 As String = sgEzAuth_MacAdd3
        Dim sMacAdCompau_3 As String

        ' Builds the 10-character compact form used by the checksums. Scanning from the right,
        ' spaces and dashes are dropped and only the last ten remaining characters are kept, e.g.
        ' "00-MA-12-34-56-78" gives "MA12345678".
        sMacAdCompau_1 = ""
        For iL = Len(sMacAdd_1) To 1 Step -1
            If (Mid(sMacAdd_1, iL, 1) <> " ") And (Mid(sMacAdd_1, iL, 1) <> "-") Then
                If Len(sMacAdCompau_1) < 10 Then
                    sMacAdCompau_1 = Mid(sMacAdd_1, iL, 1) & sMacAdCompau_1
                End If
            End If
        Next iL

        sMacAdCompau_2 = ""
        For iL = Len(sMacAdd_2) To 1 Step -1
            If (Mid(sMacAdd_2, iL, 1) <> " ") And (Mid(sMacAdd_2, iL, 1) <> "-") Then
                If Len(sMacAdCompau_2) < 10 Then
                    sMacAdCompau_2 = Mid(sMacAdd_2, iL, 1) & sMacAdCompau_2
                End If
            End If
        Next iL

        sMacAdCompau_3 = ""
        For iL = Len(sMacAdd_3) To 1 Step -1
            If (Mid(sMacAdd_3, iL, 1) <> " ") And (Mid(sMacAdd_3, iL, 1) <> "-") Then
                If Len(sMacAdCompau_3) < 10 Then
                    sMacAdCompau_3 = Mid(sMacAdd_3, iL, 1) & sMacAdCompau_3
                End If
            End If
        Next iL

        ' The dashed adapter string, not the compact one, goes to the file reader, because names
        ' in the file are compared in dashed form.
        Dim sAuthPath As String = sgEzCadAuth_AppPath & "\support"

        sEzMacAdd = ""
        sEzMacAdd = Ez_GetAuthCode_ReadAuthCode_FromTxtFile(sAuthPath, sMacAdd_1)
        ' The field is split by position: characters 1–13 are the auth code, 14–15 a two-digit
        ' year and 16–23 an eight-character check value. A shorter field leaves the later parts
        ' empty.
        sgEzAuth_DvbExpDate = Mid(sEzMacAdd, 14, 2)
        sgEzAuth_ForDvbChk_Code = Mid(sEzMacAdd, 16, 8)

        sEzMacAdd = Mid(sEzMacAdd, 1, 13)
        ' Ez_GetAuthCode_DvbExpdate receives the compact adapter through this global, so it must
        ' be set before the checksum call for this candidate.
        sgEzAuth_sMacAdd = sMacAdCompau_1
        ' Spaces inside the first 13 characters are removed. If any were present, the result is
        ' shorter than 13 and the candidate fails the length test below.
        sACode = ""
        For iL = 1 To Len(sEzMacAdd)
            If Mid(sEzMacAdd, iL, 1) <> " " Then
                sACode = sACode & Mid(sEzMacAdd, iL, 1)
            End If
        Next iL

        sEzMacAdd = Mid(sACode, 1, 13)

        ' Ez_GetAuthCode_ChkAuth reads characters 1 to 13 by position, so only a 13-character code
        ' goes on. A missing file, no matching line or a short code appends "100000" instead.
        If (sEzMacAdd <> "") And Len(sEzMacAdd) = 13 Then
            sChkAuthErrCode = sChkAuthErrCode & "0"
            bAuthOk = Ez_GetAuthCode_ChkAuth(sMacAdCompau_1, sEzMacAdd)
            If bAuthOk = True Then

                ' Ez_GetAuthCode_ChkAuth has just set this value from the same code. For any other
                ' value, passing Ez_GetAuthCode_ChkAuth is enough.
                If sgEzAuth_sAvDate = "5012" Then

                    sACode = Ez_GetAuthCode_DvbExpdate(sgEzAuth_sMacAdd, sgEzAuth_sCadVer, sgEzAuth_sAvDate, sgEzAuth_sRandan, sgEzAuth_DvbExpDate)

                    ' The recomputed eight characters must equal characters 16–23 of the field
                    ' exactly; a mismatch appends "E".
                    If sACode = sgEzAuth_ForDvbChk_Code Then
                        ' Example: year field "10" gives "2010", and 2010 >= 2008 passes. "07"
                        ' gives 2007, which appends "F".
                        Dim dCodeDate As String = "20" & sgEzAuth_DvbExpDate
                        If Val(dCodeDate) >= Val(sgEzAuth_DrvVerDate) Then
                            EzAuth_ChkMacAdd = True
                            bgEzAuthIsPass = True
                        Else
                            sChkAuthErrCode = sChkAuthErrCode & "F"
                        End If

                    Else
                        sChkAuthErrCode = sChkAuthErrCode & "E"
                    End If
                Else
                    EzAuth_ChkMacAdd = True
                    bgEzAuthIsPass = True
                End If
            End If

        Else
            sChkAuthErrCode = sChkAuthErrCode & "100000"
        End If

        ' Keeps only the first two trail characters ("1" plus "0" or "1"), so the second
        ' candidate's digits replace the first candidate's rather than follow them.
        If EzAuth_ChkMacAdd = False Then
            sChkAuthErrCode = Mid(sChkAuthErrCode, 1, 2)
            sEzMacAdd = ""
            sEzMacAdd = Ez_GetAuthCode_ReadAuthCode_FromTxtFile(sAuthPath, sMacAdd_2)
            sgEzAuth_DvbExpDate = Mid(sEzMacAdd, 14, 2)
            sgEzAuth_ForDvbChk_Code = Mid(sEzMacAdd, 16, 8)

            sEzMacAdd = Mid(sEzMacAdd, 1, 13)
            sgEzAuth_sMacAdd = sMacAdCompau_2
            sACode = ""
            For iL = 1 To Len(sEzMacAdd)
                If Mid(sEzMacAdd, iL, 1) <> " " Then
                    sACode = sACode & Mid(sEzMacAdd, iL, 1)
                End If
            Next iL

            sEzMacAdd = Mid(sACode, 1, 13)

            If (sEzMacAdd <> "") And Len(sEzMacAdd) = 13 Then
                sChkAuthErrCode = sChkAuthErrCode & "0"
                bAuthOk = Ez_GetAuthCode_ChkAuth(sMacAdCompau_2, sEzMacAdd)
                If bAuthOk = True Then

                    If sgEzAuth_sAvDate = "5012" Then

                        sACode = Ez_GetAuthCode_DvbExpdate(sgEzAuth_sMacAdd, sgEzAuth_sCadVer, sgEzAuth_sAvDate, sgEzAuth_sRandan, sgEzAuth_DvbExpDate)

                        If sACode = sgEzAuth_ForDvbChk_Code Then
                            Dim dCodeDate As String = "20" & sgEzAuth_DvbExpDate
                            If Val(dCodeDate) >= Val(sgEzAuth_DrvVerDate) Then
                                EzAuth_ChkMacAdd = True
                                bgEzAuthIsPass = True
                            Else
                                sChkAuthErrCode = sChkAuthErrCode & "F"
                            End If

                        Else
                            sChkAuthErrCode = sChkAuthErrCode & "E"
                        End If
                    Else
                        EzAuth_ChkMacAdd = True
                        bgEzAuthIsPass = True
                    End If

                End If

            Else
                sChkAuthErrCode = sChkAuthErrCode & "100000"
            End If
        End If

        ' Third and last candidate, run with the same steps. If it also fails, the function
        ' returns False and the trail describes this attempt.
        If EzAuth_ChkMacAdd = False Then
            sChkAuthErrCode = Mid(sChkAuthErrCode, 1, 2)
            sEzMacAdd = ""
            sEzMacAdd = Ez_GetAuthCode_ReadAuthCode_FromTxtFile(sAuthPath, sMacAdd_3)
            sgEzAuth_DvbExpDate = Mid(sEzMacAdd, 14, 2)
            sgEzAuth_ForDvbChk_Code = Mid(sEzMacAdd, 16, 8)

            sEzMacAdd = Mid(sEzMacAdd, 1, 13)
            sgEzAuth_sMacAdd = sMacAdCompau_3
            sACode = ""
            For iL = 1 To Len(sEzMacAdd)
                If Mid(sEzMacAdd, iL, 1) <> " " Then
                    sACode = sACode & Mid(sEzMacAdd, iL, 1)
                End If
            Next iL

            sEzMacAdd = Mid(sACode, 1, 13)

            If (sEzMacAdd <> "") And Len(sEzMacAdd) = 13 Then
                sChkAuthErrCode = sChkAuthErrCode & "0"
                bAuthOk = Ez_GetAuthCode_ChkAuth(sMacAdCompau_3, sEzMacAdd)
                If bAuthOk = True Then

                    If sgEzAuth_sAvDate = "5012" Then

                        sACode = Ez_GetAuthCode_DvbExpdate(sgEzAuth_sMacAdd, sgEzAuth_sCadVer, sgEzAuth_sAvDate, sgEzAuth_sRandan, sgEzAuth_DvbExpDate)

                        If sACode = sgEzAuth_ForDvbChk_Code Then
                            Dim dCodeDate As String = "20" & sgEzAuth_DvbExpDate
                            If Val(dCodeDate) >= Val(sgEzAuth_DrvVerDate) Then
                                EzAuth_ChkMacAdd = True
                                bgEzAuthIsPass = True
                            Else
                                sChkAuthErrCode = sChkAuthErrCode & "F"
                            End If

                        Else
                            sChkAuthErrCode = sChkAuthErrCode & "E"
                        End If
                    Else
                        EzAuth_ChkMacAdd = True
                        bgEzAuthIsPass = True
                    End If
                End If

            Else
                sChkAuthErrCode = sChkAuthErrCode & "100000"
            End If
        End If

    End Function

    ''' <summary>
    ''' Computes the eight-character value compared with characters 16–23 of the auth field. For
    ''' each of the eight bit positions, it counts how many characters among a key, the compact
    ''' adapter, the version, the date, the random pair and the two-digit year have that bit set.
    ''' Each count is then written as one character.
    ''' </summary>
    Private Function Ez_GetAuthCode_DvbExpdate(sMacAdd As String, sCadVer As String, sAvDate As String, sRanden As String, sExpDate As String) As String
        Dim i As Integer
        Dim sMac As String
        Dim sChkCode As String

        Dim iSumM(8) As Integer
        Dim sBitM As String
        Dim j As Integer
        Dim sBitarryM(8) As String
        Dim sKeyStrM(8) As String
        ' The key comes from the sGAuthChkCode entry that Ez_GetAuthCode_FindChkCode picks from
        ' the random pair.
        sChkCode = Ez_GetAuthCode_FindChkCode(sRanden)

        Dim sKeyChr As String = ""

        ' Asc raises an error if sRanden has fewer than two characters. The parity of the two
        ' character codes chooses which alternate characters of the key are used.
        i = (Asc(Mid(sRanden, 1, 1)) + (Asc(Mid(sRanden, 2, 1))))

        Dim ii As Integer
        Dim bChr As Boolean
        ' Even sum: bChr starts False, so characters 2, 4, 6, … are taken; a 10-character key
        ' gives positions 2, 4, 6, 8 and 10.
        If i = 2 * Int(i / 2) Then
            bChr = False

            For ii = 1 To Len(sChkCode)
                If bChr = True Then
                    sKeyChr = sKeyChr & Mid(sChkCode, ii, 1)

                End If
                bChr = Not bChr

            Next ii
        Else
            ' Odd sum: characters 1, 3, 5, … are taken, stopping before the last position; a
            ' 10-character key gives positions 1, 3, 5, 7 and 9.
            bChr = True

            For ii = 1 To Len(sChkCode) - 1
                If bChr = True Then
                    sKeyChr = sKeyChr & Mid(sChkCode, ii, 1)
                End If
                bChr = Not bChr
            Next ii
        End If

        ' Only characters 3–10 of the compact adapter are counted, e.g. "MA12345678" contributes
        ' "12345678".
        sMac = Mid(sMacAdd, 3, 8)
        For i = 1 To 8
            iSumM(i) = 0
        Next i

        ' Every character from every string adds its bits to the same counts. The result therefore
        ' depends on the whole set of characters, not on their order or on which string they came
        ' from.
        For i = 1 To Len(sKeyChr)
            sBitM = Ez_GetAuthCode_DvbExpDate_ChrBit(Mid(sKeyChr, i, 1))
            For j = 1 To 8
                iSumM(j) = iSumM(j) + Val(Mid(sBitM, j, 1))
            Next j
        Next i

        For i = 1 To Len(sMac)
            sBitM = Ez_GetAuthCode_DvbExpDate_ChrBit(Mid(sMac, i, 1))
            For j = 1 To 8
                iSumM(j) = iSumM(j) + Val(Mid(sBitM, j, 1))
            Next j
        Next i

        For i = 1 To Len(sCadVer)
            sBitM = Ez_GetAuthCode_DvbExpDate_ChrBit(Mid(sCadVer, i, 1))
            For j = 1 To 8
                iSumM(j) = iSumM(j) + Val(Mid(sBitM, j, 1))
            Next j
        Next i

        For i = 1 To Len(sAvDate)
            sBitM = Ez_GetAuthCode_DvbExpDate_ChrBit(Mid(sAvDate, i, 1))
            For j = 1 To 8
                iSumM(j) = iSumM(j) + Val(Mid(sBitM, j, 1))
            Next j
        Next i

        For i = 1 To Len(sRanden)
            sBitM = Ez_GetAuthCode_DvbExpDate_ChrBit(Mid(sRanden, i, 1))
            For j = 1 To 8
                iSumM(j) = iSumM(j) + Val(Mid(sBitM, j, 1))
            Next j
        Next i


        For i = 1 To Len(sExpDate)
            sBitM = Ez_GetAuthCode_DvbExpDate_ChrBit(Mid(sExpDate, i, 1))
            For j = 1 To 8
                iSumM(j) = iSumM(j) + Val(Mid(sBitM, j, 1))
            Next j
        Next i
        ' A count below 10 becomes its digit, and 10 or above becomes Chr(count + 55), so 10 gives
        ' "A" and 12 gives "C".
        For i = 1 To 8

            sKeyStrM(i) = ""
            If iSumM(i) < 10 Then
                sKeyStrM(i) = iSumM(i)
            Else
                sKeyStrM(i) = Chr(iSumM(i) + 55)
            End If

        Next i

        Ez_GetAuthCode_DvbExpdate = ""


        ' Prepending reverses the order, so the result starts with the count for position 8 (the
        ' lowest bit) and ends with position 1 (the highest).
        For i = 1 To 8
            Ez_GetAuthCode_DvbExpdate = sKeyStrM(i) & Ez_GetAuthCode_DvbExpdate
        Next i

    End Function

    ''' <summary>
    ''' Returns the character code of sS1 in binary, highest digit first, left-padded with zeros to
    ''' at least eight digits; "A" (65) gives "01000001". Asc raises an error on an empty string.
    ''' </summary>
    Private Function Ez_GetAuthCode_DvbExpDate_ChrBit(sS1 As String) As String
        Dim i As Integer
        Dim sBitStr As String
        Dim bBit As Boolean
        Dim iTemp As Integer
        Dim iTemp2 As Integer

        iTemp = Asc(sS1)

        If iTemp = 0 Then
            Ez_GetAuthCode_DvbExpDate_ChrBit = "00000000"
            Exit Function
        End If

        sBitStr = ""
        bBit = True
        While bBit = True
            ' Takes the remainder by 2 and prepends it, halving until zero, which builds the
            ' digits highest first.
            iTemp2 = iTemp - ((Int(iTemp / 2)) * 2)
            sBitStr = iTemp2 & sBitStr
            iTemp = Int(iTemp / 2)
            If iTemp = 0 Then
                bBit = False
            End If
        End While

        ' Codes above 255 give more than eight digits, and callers read only the first eight.
        If Len(sBitStr) < 8 Then
            iTemp2 = 8 - Len(sBitStr)

            For i = 1 To iTemp2
                sBitStr = "0" & sBitStr

            Next i
        End If
        Ez_GetAuthCode_DvbExpDate_ChrBit = sBitStr

    End Function

    ''' <summary>
    ''' Decodes a 13-character auth code, recomputes its eight-character part from the adapter
    ''' string, and checks today's year-month against a window. Each stage appends "0" on a pass; on
    ''' a fail it appends "1" and stops.
    ''' </summary>
    Private Function Ez_GetAuthCode_ChkAuth(sMac As String, sACode As String) As Boolean
        Dim INow As Integer, IAvDate As Integer
        Dim sAvDate As String, sAuCode As String
        Dim sRandan As String, sCadVer As String
        Dim sTemp As String
        Dim iStartDate As Integer
        Ez_GetAuthCode_ChkAuth = True
        sRandan = ""
        sAvDate = ""
        sCadVer = ""
        sAuCode = ""
        ' Ez_GetAuthCode_ChkAuth_FindVerDateRanden takes its parameters ByVal, so its results
        ' arrive only in the 18-character return value, which is sliced by position below.
        sTemp = Ez_GetAuthCode_ChkAuth_FindVerDateRanden(sACode, sRandan, sAvDate, sCadVer, sAuCode)
        ' Slices: 1–2 are the random pair, 3–6 the value decoded from the code's second character,
        ' 7–10 the value from its seventh and twelfth characters, and 11–18 the eight-character
        ' part. Locally, slice 3–6 is named sAvDate and slice 7–10 sCadVer, while sgEzAuth_sCadVer
        ' receives 3–6 and sgEzAuth_sAvDate receives 7–10.
        sRandan = Mid(sTemp, 1, 2)
        sAvDate = Mid(sTemp, 3, 4)
        sCadVer = Mid(sTemp, 7, 4)
        sgEzAuth_sRandan = Mid(sTemp, 1, 2)
        sgEzAuth_sCadVer = Mid(sTemp, 3, 4)
        sgEzAuth_sAvDate = Mid(sTemp, 7, 4)
        sAuCode = Mid(sTemp, 11, 8)
        ' A 7–10 slice whose value is below 1, such as "0000", fails with "1".
        If Val(sCadVer) < 1 Then
            sChkAuthErrCode = sChkAuthErrCode & "1"
            Ez_GetAuthCode_ChkAuth = False
            Exit Function
        Else
            sChkAuthErrCode = sChkAuthErrCode & "0"
        End If
        ' The recomputation needs exactly the 10-character compact adapter.
        If Len(sMac) <> 10 Then
            Ez_GetAuthCode_ChkAuth = False
            sChkAuthErrCode = sChkAuthErrCode & "1"
            Exit Function
        Else
            sChkAuthErrCode = sChkAuthErrCode & "0"
        End If
        ' Arguments follow Ez_GetAuthCode's parameter order, so its sCadVer parameter receives
        ' slice 3–6 and its sAvDate parameter slice 7–10. Example: code "ABCDEFGHIJKLM" gives
        ' random pair "DI", "2001" and "1312", and the result is compared with "ACEFHJKM".
        sTemp = Ez_GetAuthCode(sMac, sAvDate, sCadVer, sRandan)
        If sTemp = sAuCode Then
            sChkAuthErrCode = sChkAuthErrCode & "0"
        Else
            Ez_GetAuthCode_ChkAuth = False
            sChkAuthErrCode = sChkAuthErrCode & "1"
            Exit Function
        End If
        sChkAuthErrCode = sChkAuthErrCode & "0"
        ' For this value the check ends successfully here, without the date window.
        If sCadVer = "2612" Then
            sChkAuthErrCode = sChkAuthErrCode & "0"
            Exit Function
        End If
        Dim dateToDay As DateTime
        dateToDay = DateTime.Now

        Dim sY As String
        Dim sM As String, sD As String

        sM = dateToDay.Month.ToString
        sY = dateToDay.Year.ToString
        sD = dateToDay.Day.ToString
        ' Builds today's year-month as a number: March 2024 gives "24" & "0" & "3" = 2403, and
        ' November 2024 gives 2411.
        If Len(sM) = 1 Then
            INow = Val(Right(sY, 2) & "0" & sM)
        Else
            INow = Val(Right(sY, 2) & sM)
        End If
        ' Slice 7–10 is the upper bound in the same year-month form; "1312" allows months up to
        ' 1312.
        IAvDate = Val(sCadVer)
        If Len(sM) = 1 Then
            iStartDate = Ez_GetAuthCode_ChkAuth_FindStartDate(Mid(sY, 3, 2) & "0" & sM)
        Else
            iStartDate = Ez_GetAuthCode_ChkAuth_FindStartDate(Mid(sY, 3, 2) & sM)
        End If

        ' Passes only when the stored start month from ezcp.txt is not later than today and today
        ' is not later than the bound.
        If (INow >= iStartDate) And (INow <= IAvDate) Then


            sChkAuthErrCode = sChkAuthErrCode & "0"
        Else
            Ez_GetAuthCode_ChkAuth = False
            sChkAuthErrCode = sChkAuthErrCode & "1"
        End If
    End Function

    ''' <summary>
    ''' Reads and rewrites ezcp.txt in the support folder and returns the lower bound for the window
    ''' check. It returns today's year-month when the stored month is empty or not later than today,
    ''' and 9999 otherwise.
    ''' </summary>
    Private Function Ez_GetAuthCode_ChkAuth_FindStartDate(sToDay As String) As Integer
        ' 9999 is above any year-month this module builds (at most 9912), so every path that keeps
        ' it makes the window check fail.
        Ez_GetAuthCode_ChkAuth_FindStartDate = 9999

        Dim filePath As String
        Dim i As Integer
        Dim drive_lines() As String
        Dim UseDate As String

        Dim sFileIni As String
        Dim objToDay As Object


        sFileIni = sgEzCadAuth_AppPath & "/support"
        filePath = sFileIni & "/ezcp.txt"
        UseDate = ""


        ' When the file is missing, filePath still holds the file's path and UseDate is empty at
        ' Line999. The new file therefore gets the path and an empty second line, and the next
        ' call, seeing an empty date, returns today.
        If EzFileDir.bgEzFile_FileExits(filePath) = True Then

            objToDay = EzFileDir.bgEzFile_ReadFile(filePath)

            ' An unreadable file jumps before filePath is cleared, so it is rewritten the same way
            ' as a missing one.
            If TypeName(objToDay) = "Nothing" Then
                GoTo Line999
            End If

            drive_lines = objToDay

            filePath = ""
            UseDate = ""

            For i = 0 To drive_lines.Length - 1
                If i = 0 Then
                    filePath = drive_lines(i)
                End If
                If i = 1 Then
                    UseDate = drive_lines(i)
                End If
            Next i
            If UseDate = "" Then
                UseDate = sToDay
                Ez_GetAuthCode_ChkAuth_FindStartDate = Val(sToDay)

            Else
                ' If today is earlier than the stored month, e.g. today 2403 and stored 2405, the
                ' return stays 9999 and 2405 stays in the file, so the check keeps failing until
                ' the calendar reaches 2405.
                If Val(sToDay) >= Val(UseDate) Then
                    UseDate = sToDay
                    Ez_GetAuthCode_ChkAuth_FindStartDate = Val(sToDay)
                End If
            End If
        End If
Line999:

        ' Runs on every path, including a missing or unreadable file; File.CreateText replaces any
        ' existing content.
        Using sw As System.IO.StreamWriter = System.IO.File.CreateText(sFileIni & "/ezcp.txt")
            sw.WriteLine(filePath)
            sw.WriteLine(UseDate)
            sw.Flush()
        End Using
    End Function

    ''' <summary>
    ''' Maps a year string to a version-number string, e.g. "2005" gives "16.1". Any unlisted input,
    ''' including "2008", gives "15".
    ''' </summary>
    Private Function Ez_GetAuthCode_ChkAuth_TransCadVer(sCadVer As String) As String
        Ez_GetAuthCode_ChkAuth_TransCadVer = "15"
        Select Case sCadVer
            Case "2000"
                Ez_GetAuthCode_ChkAuth_TransCadVer = "15"
            Case "2002"
                Ez_GetAuthCode_ChkAuth_TransCadVer = "15.06"
            Case "2004"
                Ez_GetAuthCode_ChkAuth_TransCadVer = "16"
            Case "2005"
                Ez_GetAuthCode_ChkAuth_TransCadVer = "16.1"
            Case "2006"
                Ez_GetAuthCode_ChkAuth_TransCadVer = "16.2"
            Case "2007"
                Ez_GetAuthCode_ChkAuth_TransCadVer = "17"
        End Select
    End Function
    ' match Matrix C , D , E , F
    Public Function Ez_GetAuthCode(sMacAdd As String, sCadVer As String, sAvDate As String, sRanden As String) As String
        ' Builds the eight-character code from the compact adapter, the random pair and two
        ' numeric fields. Each input is written as binary rows into matrices A–F, and the 33 rows
        ' are summed per column. Odd columns become 33 minus their sum, and each 0–33 result is
        ' mapped to a character through the table below. The module-level matrices are overwritten
        ' on every call.
        Dim sChkFlag As String
        Dim sChkCodeSt As String
        Dim bbar As Boolean
        Dim sChar As String
        Dim Temp As Integer
        Dim sChkCode As String
        Dim sChkStr As String
        Dim I As Integer
        Dim J As Integer
        Dim iRow As Integer
        Dim sMacStr As String
        Dim IAsc As Integer
        Dim iColumn As Integer

        Dim iSum(8) As Integer
        Dim sKeyStr(8) As String
        Dim sBit As String


        ' The sGAuthChkCode entry picked from the random pair fills matrix B, which reads ten
        ' characters from it. Past the end, Mid returns an empty string, on which Asc raises an
        ' error.
        sChkCode = Ez_GetAuthCode_FindChkCode(sRanden)

        sChkFlag = "NULL"

        If Len(sMacAdd) <> 10 Then
            sChkFlag = False
        End If
        For I = 1 To Len(sMacAdd)
            Temp = Asc(Mid(sMacAdd, I, 1))

            Select Case Temp
                Case (Temp > 47 And Temp < 58), (Temp > 64 And Temp < 91), (Temp > 96 And Temp < 123)
                Case Else
                    sChkFlag = False
            End Select
        Next I

        ' Swaps each adjacent pair of the ten characters, e.g. "MA12345678" becomes "AM21436587".
        sMacStr = Mid(sMacAdd, 2, 1) & Mid(sMacAdd, 1, 1) & Mid(sMacAdd, 4, 1) & Mid(sMacAdd, 3, 1) & Mid(sMacAdd, 6, 1) & Mid(sMacAdd, 5, 1) & Mid(sMacAdd, 8, 1) & Mid(sMacAdd, 7, 1) & Mid(sMacAdd, 10, 1) & Mid(sMacAdd, 9, 1)
        ' EzAuth_Matrx A Append Mac Add 
        For iRow = 1 To 10
            ' Asc raises an error if sMacStr is shorter than ten characters.
            sChar = Mid(sMacStr, iRow, 1)
            IAsc = Asc(sChar)

            For J = 1 To 8
                iMaTricA(iRow, J) = 0
            Next J
            ' Each row starts at its own column: row r at column r for rows 1–8, and rows 9 and 10
            ' at columns 1 and 2. The same character in different rows therefore sets different
            ' columns.
            iColumn = iRow Mod 8
            If iColumn = 0 Then
                iColumn = 8
            End If
            If iRow = 9 Then
                iColumn = 1
            End If
            ' Writes the value in binary, lowest digit first, starting at the start column and
            ' wrapping from 8 back to 1. The IAsc = 2 and IAsc = 1 branches write the top digits
            ' and stop. For "A" (65) starting at column 1, columns 1 and 7 get 1, columns 2–6 get
            ' 0, and column 8 keeps the 0 from the reset.
            bBar = True
            While bBar = True
                If IAsc = 0 Then
                    bBar = False

                Else
                    J = IAsc Mod 2
                    If J = 0 Then
                        iMaTricA(iRow, iColumn) = 0
                    Else
                        iMaTricA(iRow, iColumn) = 1
                    End If
                    IAsc = Int(IAsc / 2)

                    If IAsc = 2 Then
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricA(iRow, iColumn) = 0
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricA(iRow, iColumn) = 1
                        bBar = False
                    End If
                    If IAsc = 1 Then
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricA(iRow, iColumn) = 1
                        bBar = False
                    End If
                End If


                iColumn = iColumn + 1
                If iColumn = 9 Then
                    iColumn = 1
                End If

            End While
            sBit = iMaTricA(iRow, 1) & iMaTricA(iRow, 2) & iMaTricA(iRow, 3) & iMaTricA(iRow, 4) & iMaTricA(iRow, 5) & iMaTricA(iRow, 6) & iMaTricA(iRow, 7) & iMaTricA(iRow, 8)
        Next iRow

        ' EzAuth_Matrx B Append Mac Add 
        For iRow = 1 To 10
            ' Matrix B uses the same binary layout as matrix A, taking the first ten characters of
            ' the key entry.
            sChar = Mid(sChkCode, iRow, 1)
            IAsc = Asc(sChar)

            For J = 1 To 8
                iMaTricB(iRow, J) = 0
            Next J
            iColumn = iRow Mod 8
            If iColumn = 0 Then
                iColumn = 8
            End If
            If iRow = 9 Then
                iColumn = 1
            End If
            bBar = True
            While bBar = True
                If IAsc = 0 Then
                    bBar = False

                Else
                    J = IAsc Mod 2
                    If J = 0 Then
                        iMaTricB(iRow, iColumn) = 0
                    Else
                        iMaTricB(iRow, iColumn) = 1
                    End If
                    IAsc = Int(IAsc / 2)

                    If IAsc = 2 Then
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricB(iRow, iColumn) = 0
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricB(iRow, iColumn) = 1
                        bBar = False
                    End If
                    If IAsc = 1 Then
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricB(iRow, iColumn) = 1
                        bBar = False
                    End If
                End If


                iColumn = iColumn + 1
                If iColumn = 9 Then
                    iColumn = 1
                End If

            End While
            sBit = iMaTricB(iRow, 1) & iMaTricB(iRow, 2) & iMaTricB(iRow, 3) & iMaTricB(iRow, 4) & iMaTricB(iRow, 5) & iMaTricB(iRow, 6) & iMaTricB(iRow, 7) & iMaTricB(iRow, 8)
        Next iRow

        ' EzAuth_Matrx C Append CAD VER
        IAsc = Val(sCadVer) - 2000
        ' Row 1 of matrix C holds Val(sCadVer) − 2000 starting at column 1, e.g. "2001" gives 1, a
        ' single 1 in column 1.
        For J = 1 To 8
            iMaTricC(1, J) = 0
        Next J
        iColumn = 1
        bBar = True
        While bBar = True
            If IAsc = 0 Then
                bBar = False

            Else
                J = IAsc Mod 2
                If J = 0 Then
                    iMaTricC(1, iColumn) = 0
                Else
                    iMaTricC(1, iColumn) = 1
                End If
                IAsc = Int(IAsc / 2)

                If IAsc = 2 Then
                    iColumn = iColumn + 1
                    If iColumn = 9 Then
                        iColumn = 1
                    End If
                    iMaTricC(1, iColumn) = 0
                    iColumn = iColumn + 1
                    If iColumn = 9 Then
                        iColumn = 1
                    End If
                    iMaTricC(1, iColumn) = 1
                    bBar = False
                End If
                If IAsc = 1 Then
                    iColumn = iColumn + 1
                    If iColumn = 9 Then
                        iColumn = 1
                    End If
                    iMaTricC(1, iColumn) = 1
                    bBar = False
                End If
            End If

            iColumn = iColumn + 1
            If iColumn = 9 Then
                iColumn = 1
            End If

        End While
        sBit = iMaTricC(1, 1) & iMaTricC(1, 2) & iMaTricC(1, 3) & iMaTricC(1, 4) & iMaTricC(1, 5) & iMaTricC(1, 6) & iMaTricC(1, 7) & iMaTricC(1, 8)
        '
        ' EzAuth_Matrx C Append AVIABLIE Year
        '
        IAsc = Val(Mid(sAvDate, 1, 2))
        ' Row 2 holds the first two digits of sAvDate; "1312" gives 13, written lowest digit first
        ' as 1, 0, 1, 1 in columns 1–4.
        For J = 1 To 8
            iMaTricC(2, J) = 0
        Next J
        iColumn = 1
        bBar = True
        While bBar = True
            If IAsc = 0 Then
                bBar = False

            Else
                J = IAsc Mod 2
                If J = 0 Then
                    iMaTricC(2, iColumn) = 0
                Else
                    iMaTricC(2, iColumn) = 1
                End If
                IAsc = Int(IAsc / 2)

                If IAsc = 2 Then
                    iColumn = iColumn + 1
                    If iColumn = 9 Then
                        iColumn = 1
                    End If
                    iMaTricC(2, iColumn) = 0
                    iColumn = iColumn + 1
                    If iColumn = 9 Then
                        iColumn = 1
                    End If
                    iMaTricC(2, iColumn) = 1
                    bBar = False
                End If
                If IAsc = 1 Then
                    iColumn = iColumn + 1
                    If iColumn = 9 Then
                        iColumn = 1
                    End If
                    iMaTricC(2, iColumn) = 1
                    bBar = False
                End If
            End If

            iColumn = iColumn + 1
            If iColumn = 9 Then
                iColumn = 1
            End If

        End While
        sBit = iMaTricC(2, 1) & iMaTricC(2, 2) & iMaTricC(2, 3) & iMaTricC(2, 4) & iMaTricC(2, 5) & iMaTricC(2, 6) & iMaTricC(2, 7) & iMaTricC(2, 8)

        'EzAuth_Matrx C Append AVIABLIE Month
        '
        IAsc = Val(Mid(sAvDate, 3, 2))
        ' Row 3 holds digits 3–4; 12 gives 0, 0, 1, 1 in columns 1–4.
        For J = 1 To 8
            iMaTricC(3, J) = 0
        Next J
        iColumn = 1
        bBar = True
        While bBar = True
            If IAsc = 0 Then
                bBar = False

            Else
                J = IAsc Mod 2
                If J = 0 Then
                    iMaTricC(3, iColumn) = 0
                Else
                    iMaTricC(3, iColumn) = 1
                End If
                IAsc = Int(IAsc / 2)

                If IAsc = 2 Then
                    iColumn = iColumn + 1
                    If iColumn = 9 Then
                        iColumn = 1
                    End If
                    iMaTricC(3, iColumn) = 0
                    iColumn = iColumn + 1
                    If iColumn = 9 Then
                        iColumn = 1
                    End If
                    iMaTricC(3, iColumn) = 1
                    bBar = False
                End If
                If IAsc = 1 Then
                    iColumn = iColumn + 1
                    If iColumn = 9 Then
                        iColumn = 1
                    End If
                    iMaTricC(3, iColumn) = 1
                    bBar = False
                End If
            End If

            iColumn = iColumn + 1
            If iColumn = 9 Then
                iColumn = 1
            End If

        End While
        sBit = iMaTricC(3, 1) & iMaTricC(3, 2) & iMaTricC(3, 3) & iMaTricC(3, 4) & iMaTricC(3, 5) & iMaTricC(3, 6) & iMaTricC(3, 7) & iMaTricC(3, 8)

        ' Matrix D Find Chk Code

        IAsc = Val(Mid(sAvDate, 1, 2))
        ' Five characters of the sGAuthChkCode entry at the first two date digits plus 1300 fill
        ' matrix D; 13 selects entry 1313.
        sChkCodeSt = sGAuthChkCode(IAsc + 1300)

        For iRow = 1 To 5
            sChar = Mid(sChkCodeSt, iRow, 1)
            IAsc = Asc(sChar)
            For J = 1 To 8
                iMaTricD(iRow, J) = 0
            Next J
            iColumn = iRow Mod 8
            If iColumn = 0 Then
                iColumn = 8
            End If
            If iRow = 9 Then
                iColumn = 1
            End If
            bBar = True
            While bBar = True
                If IAsc = 0 Then
                    bBar = False

                Else
                    J = IAsc Mod 2
                    If J = 0 Then
                        iMaTricD(iRow, iColumn) = 0
                    Else
                        iMaTricD(iRow, iColumn) = 1
                    End If
                    IAsc = Int(IAsc / 2)

                    If IAsc = 2 Then
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricD(iRow, iColumn) = 0
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricD(iRow, iColumn) = 1
                        bBar = False
                    End If
                    If IAsc = 1 Then
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricD(iRow, iColumn) = 1
                        bBar = False
                    End If
                End If

                iColumn = iColumn + 1
                If iColumn = 9 Then
                    iColumn = 1
                End If

            End While
            sBit = iMaTricD(iRow, 1) & iMaTricD(iRow, 2) & iMaTricD(iRow, 3) & iMaTricD(iRow, 4) & iMaTricD(iRow, 5) & iMaTricD(iRow, 6) & iMaTricD(iRow, 7) & iMaTricD(iRow, 8)
        Next iRow

        ' Matrix E takes two characters of the entry at the last two date digits plus 1350; 12
        ' selects entry 1362.
        IAsc = Val(Mid(sAvDate, 3, 2))


        ' MATRIX E Find Chk Code
        sChkCodeSt = sGAuthChkCode(IAsc + 1350)

        For iRow = 1 To 2
            sChar = Mid(sChkCodeSt, iRow, 1)
            IAsc = Asc(sChar)
            For J = 1 To 8
                iMaTricE(iRow, J) = 0
            Next J
            iColumn = iRow Mod 8
            If iColumn = 0 Then
                iColumn = 8
            End If
            If iRow = 9 Then
                iColumn = 1
            End If
            bBar = True
            While bBar = True
                If IAsc = 0 Then
                    bBar = False

                Else
                    J = IAsc Mod 2
                    If J = 0 Then
                        iMaTricE(iRow, iColumn) = 0
                    Else
                        iMaTricE(iRow, iColumn) = 1
                    End If
                    IAsc = Int(IAsc / 2)

                    If IAsc = 2 Then
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricE(iRow, iColumn) = 0
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricE(iRow, iColumn) = 1
                        bBar = False
                    End If
                    If IAsc = 1 Then
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricE(iRow, iColumn) = 1
                        bBar = False
                    End If
                End If


                iColumn = iColumn + 1
                If iColumn = 9 Then
                    iColumn = 1
                End If

            End While
            sBit = iMaTricE(iRow, 1) & iMaTricE(iRow, 2) & iMaTricE(iRow, 3) & iMaTricE(iRow, 4) & iMaTricE(iRow, 5) & iMaTricE(iRow, 6) & iMaTricE(iRow, 7) & iMaTricE(iRow, 8)
        Next iRow

        ' Matrix F takes three characters of the entry at Val(sCadVer) − 2000 plus 1400; "2001"
        ' selects entry 1401.
        IAsc = Val(sCadVer) - 2000

        ' MATRIX F Find Chk Code for CAD VER
        sChkCodeSt = sGAuthChkCode(IAsc + 1400)

        For iRow = 1 To 3
            sChar = Mid(sChkCodeSt, iRow, 1)
            IAsc = Asc(sChar)
            For J = 1 To 8
                iMaTricF(iRow, J) = 0
            Next J
            iColumn = iRow Mod 8
            If iColumn = 0 Then
                iColumn = 8
            End If
            If iRow = 9 Then
                iColumn = 1
            End If
            bBar = True
            While bBar = True
                If IAsc = 0 Then
                    bBar = False

                Else
                    J = IAsc Mod 2
                    If J = 0 Then
                        iMaTricF(iRow, iColumn) = 0
                    Else
                        iMaTricF(iRow, iColumn) = 1
                    End If
                    IAsc = Int(IAsc / 2)

                    If IAsc = 2 Then
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricF(iRow, iColumn) = 0
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricF(iRow, iColumn) = 1
                        bBar = False
                    End If
                    If IAsc = 1 Then
                        iColumn = iColumn + 1
                        If iColumn = 9 Then
                            iColumn = 1
                        End If
                        iMaTricF(iRow, iColumn) = 1
                        bBar = False
                    End If
                End If


                iColumn = iColumn + 1
                If iColumn = 9 Then
                    iColumn = 1
                End If

            End While
            sBit = iMaTricF(iRow, 1) & iMaTricF(iRow, 2) & iMaTricF(iRow, 3) & iMaTricF(iRow, 4) & iMaTricF(iRow, 5) & iMaTricF(iRow, 6) & iMaTricF(iRow, 7) & iMaTricF(iRow, 8)
        Next iRow
        '
        '      total A to F matrix calculate

        For I = 1 To 8

            iSum(I) = 0
            sKeyStr(8) = ""

        Next I

        ' EzAuth_Matrx A iSum append Mac Add
        For I = 1 To 8

            For J = 1 To 10
                iSum(I) = iSum(I) + iMaTricA(J, I)
            Next J


            ' EzAuth_Matrx B append 
            For J = 1 To 10
                iSum(I) = iSum(I) + iMaTricB(J, I)
            Next J

            ' EzAuth_Matrx C append 
            For J = 1 To 3
                iSum(I) = iSum(I) + iMaTricC(J, I)
            Next J

            'EzAuth_Matrx D append 
            For J = 1 To 5
                iSum(I) = iSum(I) + iMaTricD(J, I)
            Next J

            'EzAuth_Matrx E append 
            For J = 1 To 2
                iSum(I) = iSum(I) + iMaTricE(J, I)
            Next J

            'EzAuth_Matrx F append 
            For J = 1 To 3
                iSum(I) = iSum(I) + iMaTricF(J, I)
            Next J
            Select Case I

                ' Odd columns are reflected, e.g. a sum of 5 in column 1 becomes 28, so the result
                ' stays within 0–33.
                Case 1, 3, 5, 7
                    iSum(I) = 33 - (iSum(I))
            End Select
            ' Fixed table from 0–33 to one character each, e.g. 28 gives "J". Both 24 and 33 give
            ' "X" and both 25 and 29 give "7", so different sums can yield the same character.
            Select Case iSum(I)

                Case 0
                    sKeyStr(I) = "P"
                Case 1
                    sKeyStr(I) = "F"
                Case 2
                    sKeyStr(I) = "K"
                Case 3
                    sKeyStr(I) = "3"
                Case 4
                    sKeyStr(I) = "U"
                Case 5
                    sKeyStr(I) = "A"
                Case 6
                    sKeyStr(I) = "B"
                Case 7
                    sKeyStr(I) = "S"
                Case 8
                    sKeyStr(I) = "D"
                Case 9
                    sKeyStr(I) = "Q"
                Case 10
                    sKeyStr(I) = "E"
                Case 11
                    sKeyStr(I) = "9"
                Case 12
                    sKeyStr(I) = "6"
                Case 13
                    sKeyStr(I) = "L"
                Case 14
                    sKeyStr(I) = "W"
                Case 15
                    sKeyStr(I) = "M"
                Case 16
                    sKeyStr(I) = "Y"
                Case 17
                    sKeyStr(I) = "H"
                Case 18
                    sKeyStr(I) = "C"
                Case 19
                    sKeyStr(I) = "T"
                Case 20
                    sKeyStr(I) = "4"
                Case 21
                    sKeyStr(I) = "G"
                Case 22
                    sKeyStr(I) = "Z"
                Case 23
                    sKeyStr(I) = "8"
                Case 24
                    sKeyStr(I) = "X"
                Case 25
                    sKeyStr(I) = "7"
                Case 26
                    sKeyStr(I) = "V"
                Case 27
                    sKeyStr(I) = "R"
                Case 28
                    sKeyStr(I) = "J"
                Case 29
                    sKeyStr(I) = "7"
                Case 30
                    sKeyStr(I) = "2"
                Case 31
                    sKeyStr(I) = "5"
                Case 32
                    sKeyStr(I) = "N"
                Case 33
                    sKeyStr(I) = "X"
            End Select
        Next I


        ' Characters are joined in column order 1 to 8, unlike Ez_GetAuthCode_DvbExpdate, which
        ' reverses its order.
        sChkStr = ""
        For I = 1 To 8
            sChkStr = sChkStr & sKeyStr(I)
        Next I
        Ez_GetAuthCode = sChkStr

    End Function

    ''' <summary>
    ''' Turns the two-character random pair into an index into sGAuthChkCode. "0" counts as 10,
    ''' "1"–"9" as their digit and letters A–Z in either case as 11–36, and the index is the
    ''' product, e.g. "3B" gives 3 × 12 = 36. A pair of any other length, or a character outside
    ''' those ranges, leaves a factor at 0 and so selects index 0.
    ''' </summary>
    Private Function Ez_GetAuthCode_FindChkCode(sPreCode As String) As String
        Dim slchkCode1 As String
        Dim slchkCode2 As String
        Dim iLchkCode1 As Integer
        Dim iLchkCode2 As Integer
        Dim sPreCodeIn As String


        sPreCodeIn = sPreCode

        If Len(sPreCodeIn) = 2 Then
            slchkCode1 = Mid(sPreCodeIn, 1, 1)
            slchkCode2 = Mid(sPreCodeIn, 2, 1)
            ' For "0", both following tests fail, so the 10 set here is kept.
            If Asc(slchkCode1) = 48 Then
                iLchkCode1 = 10
            End If
            If (Asc(slchkCode1) > 48) And (Asc(slchkCode1) < 58) Then
                iLchkCode1 = Val(slchkCode1)
            Else
                If (Asc(UCase(slchkCode1)) > 64) And (Asc(UCase(slchkCode1)) < 91) Then
                    iLchkCode1 = Asc(UCase(slchkCode1)) - 64 + 10
                End If
            End If

            If Asc(slchkCode2) = 48 Then
                iLchkCode2 = 10
            End If
            If (Asc(slchkCode2) > 48) And (Asc(slchkCode2) < 58) Then
                iLchkCode2 = Val(slchkCode2)
            Else
                If (Asc(UCase(slchkCode2)) > 64) And (Asc(UCase(slchkCode2)) < 91) Then
                    iLchkCode2 = Asc(UCase(slchkCode2)) - 64 + 10
                End If
            End If

        End If
        Ez_GetAuthCode_FindChkCode = sGAuthChkCode(iLchkCode1 * iLchkCode2)

    End Function

    ''' <summary>
    ''' Decodes a 13-character code by position into an 18-character string. It holds characters 4
    ''' and 9, a four-digit year from character 2, a four-digit value from characters 7 and 12, and
    ''' the characters at positions 1, 3, 5, 6, 8, 10, 11 and 13. The parameters are ByVal, so only
    ''' the return value reaches the caller.
    ''' </summary>
    Private Function Ez_GetAuthCode_ChkAuth_FindVerDateRanden(sACode As String, sRandan As String, sCadVer As String, sAvDate As String, sAuCode As String) As String
        Dim iVer As String
        Dim sChkCode As String
        Dim sHD As String
        Dim sTemp As String

        sHD = sACode
        sChkCode = Mid(sHD, 4, 1) & Mid(sHD, 9, 1)
        sRandan = sChkCode
        sTemp = Mid(sHD, 2, 1)
        ' "X" gives the module's constant "2008" and "Y" gives "2014"; any other character gives
        ' 2000 plus its offset from "A", so "B" gives 2001.
        Select Case sTemp

            Case "X"
                iVer = sgEzAuth_DrvVerDate
            Case "Y"
                iVer = "2014"
            Case Else
                iVer = 2000 + (Asc(sTemp) - 65)


        End Select

        sCadVer = iVer


        sTemp = Mid(sHD, 7, 1)

        ' First two digits of the value: "X" gives "15" and "Y" gives "21"; any other character
        ' gives its offset from "A" plus 7, zero-padded, so "A" gives "07" and "G" gives "13".
        Select Case sTemp

            Case "X"
                iVer = "15"
            Case "Y"
                iVer = "21"
            Case Else
                iVer = (Asc(sTemp) - 65) + 7
                If Len(iVer) = 1 Then
                    iVer = "0" & iVer
                End If

        End Select

        ' Last two digits: "X" gives "09"; any other character gives its offset from "A" plus 1,
        ' zero-padded, so "C" gives "03" and "L" gives "12".
        sTemp = Mid(sHD, 12, 1)
        Select Case sTemp
            Case "X"
                iVer = iVer & "09"

            Case Else
                If (Asc(sTemp) - 65) + 1 < 10 Then
                    iVer = iVer & "0" & (Asc(sTemp) - 65) + 1
                Else
                    iVer = iVer & "" & (Asc(sTemp) - 65) + 1
                End If

        End Select

        sAvDate = iVer

        ' Example: "ABCDEFGHIJKLM" returns "DI" & "2001" & "1312" & "ACEFHJKM".
        sTemp = Mid(sHD, 1, 1) & Mid(sHD, 3, 1) & Mid(sHD, 5, 1) & Mid(sHD, 6, 1) & Mid(sHD, 8, 1) & Mid(sHD, 10, 1) & Mid(sHD, 11, 1) & Mid(sHD, 13, 1)
        sAuCode = sTemp
        Ez_GetAuthCode_ChkAuth_FindVerDateRanden = sRandan & sCadVer & sAvDate & sAuCode
    End Function

    ''' <summary>
    ''' Returns the trimmed field after the second comma of the last ezauth.txt line whose name
    ''' matches sMac, ignoring case. It returns "" when the file is missing or unreadable or no line
    ''' matches.
    ''' </summary>
    Private Function Ez_GetAuthCode_ReadAuthCode_FromTxtFile(sMdbPath As String, sMac As String) As String
        Dim sMDBLine As String
        Dim sFileName As String
        Dim sTempName As String
        Dim sTempCode As String
        Dim i As Integer
        Dim iRec As Integer
        Dim iStartPos As Integer
        Dim j As Integer
        Dim objAddCode As Object
        Dim drive_lines() As String

        sFileName = sMdbPath & "\\ezauth.txt"
        Ez_GetAuthCode_ReadAuthCode_FromTxtFile = ""

        If EzFileDir.bgEzFile_FileExits(sFileName) = True Then

            objAddCode = EzFileDir.bgEzFile_ReadFile(sFileName)
            If TypeName(objAddCode) = "Nothing" Then
                GoTo Line999
            End If

            drive_lines = objAddCode

            For i = 0 To drive_lines.Length - 1

                sMDBLine = Trim(drive_lines(i))
                ' Finds the first comma; setting J to the line length ends the loop after this
                ' pass.
                For J = 1 To Len(sMDBLine)
                    If Mid(sMDBLine, J, 1) = "," Then
                        iStartPos = J
                        J = Len(sMDBLine)
                    End If

                Next J

                ' The name is the 11 characters starting seven after the first comma, prefixed
                ' with "00-MA-". "PC1,00-11-22-33-44-55,…" gives "00-MA-22-33-44-55", the same
                ' form EzAuth_GetMacAdd builds.
                sTempName = Mid(sMDBLine, iStartPos + 7, 11)
                sTempName = "00-MA-" & sTempName
                iRec = 0
                For J = 1 To Len(sMDBLine)
                    If Mid(sMDBLine, J, 1) = "," Then
                        iRec = iRec + 1
                        If iRec = 2 Then
                            iStartPos = J
                            J = Len(sMDBLine)
                        End If

                    End If
                Next J


                ' Up to 23 characters after the second comma, trimmed: the 13-character code, the
                ' two-digit year and the eight-character check value.
                sTempCode = Trim(Mid(sMDBLine, iStartPos + 1, 23))
                ' The loop does not exit on a match, so a later matching line overrides an earlier
                ' one.
                If UCase(sTempName) = UCase(sMac) Then
                    Ez_GetAuthCode_ReadAuthCode_FromTxtFile = sTempCode
                End If

            Next i


        End If
Line999:
    End Function

    ''' <summary>
    ''' Returns "abc" whatever the arguments.
    ''' </summary>
    Private Function Ez_GetAuthCode_ReadAuthCode(sMdbPath As String, sMac As String, sRecName As String) As String
        Ez_GetAuthCode_ReadAuthCode = "abc"

    End Function

    ''' <summary>
    ''' Fills the three adapter slots from the first three IPv4 adapters with a 12-digit physical
    ''' address. It also stores each such address in dashed form in sCarAdd while iCarNum is below
    ''' that array's upper bound.
    ''' </summary>
    Sub EzAuth_GetMacAdd()

        Dim i As Integer
        Dim j As Integer
        Dim iChr As Integer
        Dim Nics As NetworkInterface()
        Nics = NetworkInterface.GetAllNetworkInterfaces()
        Dim properties As System.Net.NetworkInformation.IPGlobalProperties = System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties()
        Dim sNicAdd As String
        Dim sAdd As String
        Dim nic As System.Net.NetworkInformation.NetworkInterface

        sgEzAuth_MacAdd1 = ""
        sgEzAuth_MacAdd2 = ""
        sgEzAuth_MacAdd3 = ""
        j = 0
        For Each nic In Nics
            ' Only use interfaces that support IPv4.

            If nic.Supports(System.Net.NetworkInformation.NetworkInterfaceComponent.IPv4) = False Then
                Continue For
            End If

            sNicAdd = nic.GetPhysicalAddress.ToString

            sAdd = ""
            ' Only 12-digit (six-byte) addresses are used; adapters with any other length are
            ' skipped.
            If Len(sNicAdd) = 12 Then
                iChr = 1
                For i = 1 To Len(sNicAdd)
                    ' iChr alternates between 1 and −1, so a dash follows every second digit
                    ' except the twelfth, e.g. "001122334455" becomes "00-11-22-33-44-55".
                    If iChr = 1 Then
                        sAdd = sAdd & Mid(sNicAdd, i, 1)
                    Else
                        If i = 12 Then
                            sAdd = sAdd & Mid(sNicAdd, i, 1)
                        Else
                            sAdd = sAdd & Mid(sNicAdd, i, 1) & "-"
                        End If

                    End If
                    iChr = -iChr
                Next i
                If iCarNum < UBound(sCarAdd) Then
                    iCarNum = iCarNum + 1
                    sCarAdd(iCarNum) = sAdd
                End If
                ' Keeps characters 7–17 and replaces the first six with "00-MA-", e.g.
                ' "00-11-22-33-44-55" becomes "00-MA-22-33-44-55". Repeating the step gives the
                ' same string.
                sAdd = "00-MA-" & Mid(sAdd, 7, 11)
                sAdd = "00-MA-" & Mid(sAdd, 7, 11)
                sAdd = "00-MA-" & Mid(sAdd, 7, 11)


                ' The first adapter fills all three slots, the second overwrites slots 2 and 3,
                ' and the third overwrites slot 3. Any further adapters leave the slots unchanged.
                j = j + 1

                Select Case j
                    Case 1
                        sgEzAuth_MacAdd1 = sAdd
                        sgEzAuth_MacAdd2 = sAdd
                        sgEzAuth_MacAdd3 = sAdd
                    Case 2
                        sgEzAuth_MacAdd2 = sAdd
                        sgEzAuth_MacAdd3 = sAdd
                    Case 3
                        sgEzAuth_MacAdd3 = sAdd
                End Select

            End If

        Next

    End Sub

End Module
