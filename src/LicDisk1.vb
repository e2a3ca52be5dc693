''' <summary>
''' Validates product IDs and reads license state back from license files. SetLicense strips a typed
''' product ID to digits and capitals, then unscrambles it with DecryptProdID, keyed by the version
''' digits plus the serial number. It checks the embedded serial through Base30Lng, builds a flag
''' string and writes it to the registry, triple-DES encrypted under a key derived from the
''' motherboard serial. ReadLicInfo opens three files in one directory under the shared file number
''' ksfInput. It decodes a 64-byte system record through FileGetSysInfo, follows a chain of offsets
''' through the registration file, and cross-checks the values before returning them through ByRef
''' parameters.
''' </summary>
Module LicDisk1

#Region " Common Keystroke Licensing and Support procedures "

    ''' <summary>
    ''' Byte offsets of each field inside the 64-byte system record; FileGetSysInfo reads at these
    ''' same offsets, so the two must change together.
    ''' </summary>
    Public Enum ksSysInfoPos
        Trial = 0
        NumUsers = 2
        SerialNumber = 4
        Custom = 8
        CreatedDate = 12
        Trial2 = 20
        NumUsers2 = 22
        Version = 24
        Blank = 29
    End Enum

    ''' <summary>
    ''' In-memory form of the system record; ReadLicInfo compares Trial against Trial2 and NumUsers
    ''' against NumUsers2 as a consistency check.
    ''' </summary>
    Public Structure udtSysInfo
        Dim Trial As Short
        Dim NumUsers As Short
        Dim SerialNumber As Integer
        Dim Custom As Integer
        Dim CreatedDate As Double
        Dim Trial2 As Short
        Dim NumUsers2 As Short
        Dim Version As String
        Dim Blank As String
    End Structure

    ''' <summary>
    ''' Flag alphabet indexed from 1 by SetLicense; a decoded index of 0 or one past its length is
    ''' dropped rather than mapped.
    ''' </summary>
    Public Const ksCharTable As String = "A0B1C2D3E4F5G6H7I8J9K0LMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz~!@#$%^&*()"
    ''' <summary>
    ''' Thirty-symbol digit alphabet used by Base30Lng; a symbol's digit value is its position minus
    ''' one, so "2" is 0 and "Z" is 29.
    ''' </summary>
    Public Const ksBase30CharTable As String = "23456789ABCDEFGHJKMNPRSTUVWXYZ"
    Public Const ksThisVersion As String = "7.15 - 05/14/13"
    ''' <summary>
    ''' File number shared by the FileOpen calls in ReadLicInfo; each open is closed in a Finally,
    ''' so the number is free again before the next file is opened.
    ''' </summary>
    Public Const ksfInput As Short = 149
    ''' <summary>
    ''' Record length for the random-access open of the fields file, and the size of the buffer
    ''' FileGetSysInfo fills.
    ''' </summary>
    Public Const ksSysInfoLen As Integer = 64

    Public Function DecryptProdID(ByRef KeyCode As String, ByRef sText As String, ByRef ReqLength As Integer) As String

        ' This function returns a Product ID by decrypting the incoming text.
        Dim lenKeyCode As Integer, p As Integer, Pos As Integer, c As Integer, Temp As String
        Dim RndStr As String, RndLength As Integer, CheckSum As Integer, TempStr As String
        Dim RndSrt As String

        ' Digit string searched for each key character; a key character absent from it contributes
        ' 0 to the scramble position.
        RndStr = "1587463920"

        lenKeyCode = Len(RndStr) + Len(KeyCode)
        ' Too short an input shows a message and returns "", which callers detect with QPNull.
        If Len(sText) < ReqLength Then
            MsgBox("The Product ID is not valid")
            Return ""
        End If

        TempStr = Left(sText, 1)
        ' The first character, read as a base-30 digit, gives the payload length n; the last n+1
        ' characters hold a checksum character followed by the n scrambled payload characters.
        RndLength = Base30Lng(TempStr)

        RndSrt = Right(sText, RndLength + 1)

        TempStr = Left(RndSrt, 1)
        CheckSum = Base30Lng(TempStr)
        RndSrt = Mid(RndSrt, 2)

        p = 0
        For c = 1 To Len(RndSrt)
            ' Folds each payload character's table position into a running value that must equal
            ' the checksum character's base-30 value.
            p = &H1D And (p Xor InStr(ksBase30CharTable, Mid$(RndSrt, c, 1)))
        Next c

        ' Note: This checksum error should never happen, but just in case
        If p <> CheckSum Then
            MsgBox("The Product ID is not valid")
            Return ""
        End If


        ' Decrypt the ProductID and SerialNumber fields
        Temp = ""
        ' Starting two before the end makes the first pass read the key's last character; Pos then
        ' wraps to 1 and cycles through the whole key.
        Pos = Len(KeyCode) - 2
        For c = 1 To Len(RndSrt)

            ' Find the next position to lift a character
            Pos = Pos + 1
            If Pos < 1 Or Pos > Len(KeyCode) Then Pos = 1
            p = InStr(RndStr, Mid$(KeyCode, Pos, 1)) + Pos

            ' Lift a character and append it to the output string
            p = Len(RndSrt) * p / lenKeyCode
TryAgain:
            ' Positions past either end wrap around, so the search can cycle through the whole
            ' payload.
            If p > Len(RndSrt) Then
                p = 1
            ElseIf p < 1 Then
                p = Len(RndSrt)
            End If
            ' Each taken character is overwritten with a null char, so every payload character is
            ' emitted exactly once; on a hit, the neighbouring position is tried instead.
            If Mid$(RndSrt, p, 1) <> vbNullChar Then
                Temp = Temp & Mid$(RndSrt, p, 1)
                Mid$(RndSrt, p, 1) = vbNullChar
            Else
                If (Pos Mod 1) <> 0 Then
                    p = p + 1
                Else
                    p = p - 1
                End If
                GoTo TryAgain
            End If

        Next

        Return Temp
    End Function

    'This routine returns the Trial status, license
    'status, serial number from the License files
    Public Sub ReadLicInfo(ByRef KSDir As String, _
    ByRef SerialNumber As Integer, _
    ByRef TrialStatus As Integer, _
    ByRef NumUsers As Integer, _
    ByRef SysTypeStr As String, _
    ByRef Registered As Boolean, _
    ByRef ExpDate As Double, _
    ByRef LicDate As Double, _
    ByRef Flags As Integer)

        Dim RegDouble As Double, RegByte As Short, licRegistered As Integer, licExpDate As Double
        Dim licTrial As Integer, licNumUsers As Short, licFlags As Integer
        Dim TypeFlag As Integer, UserCount As Integer, TrialFlag As Integer
        Dim RegPos As Integer, strFieldName As String, FieldNum As Integer, CheckSum As Integer
        Dim NumBytes As Integer, SysInfo As udtSysInfo, sFieldData As String, licVersion As Double

        ' Defaults returned when any file is missing or a read check fails: one user, trial status
        ' 1, type "UT". Registered, ExpDate and Flags are left untouched on those early exits.
        TrialStatus = 1
        NumUsers = 1
        SysTypeStr = "UT"

        Dim sProdID As String = ""
        Dim FieldsFile As String = KSDir & "FIELDS.KRF"
        Dim LicFilePath As String = KSDir & "KEYSTROK.LIC"
        Dim RegFilePath As String = KSDir & "KEYSTROK.REG"

        'Exit if the File does not exist.
        If Exists(FieldsFile) = False Then
            Exit Sub
        End If
        If Exists(LicFilePath) = False Then
            Exit Sub
        End If
        If Exists(RegFilePath) = False Then
            Exit Sub
        End If

        SysInfo.Trial = 0
        SysInfo.NumUsers = 0
        SysInfo.SerialNumber = 0
        SysInfo.Custom = 0
        SysInfo.CreatedDate = 0
        SysInfo.Trial2 = 0
        SysInfo.NumUsers2 = 0
        SysInfo.Version = ""
        SysInfo.Blank = ""

        ' Read in the system information block to obtain the version number
        Try
            ' Record 1 of a random-access open with a 64-byte record length is the first 64 bytes
            ' of the file.
            FileOpen(ksfInput, FieldsFile, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, ksSysInfoLen)
            FileGetSysInfo(ksfInput, 1, SysInfo)
        Catch
        Finally
            FileClose(ksfInput)
        End Try
        ' This is a string comparison against the first five characters of ksThisVersion, not a
        ' numeric one.
        If SysInfo.Version < Left$(ksThisVersion, 5) Then
            'Exit if Latest Version has not been installed
            Exit Sub
        End If

        licVersion = Val(Trim$(SysInfo.Version))
        LicDate = SysInfo.CreatedDate

        'Now read the Field Values from KEYSTROK.LIC file
        Try
            FileOpen(ksfInput, LicFilePath, OpenMode.Binary)

            ' Binary-mode positions are 1-based, so LOF-7 reads the last eight bytes as a Double,
            ' and LOF-11 reads the Integer ending four bytes before the end.
            NumBytes = CInt(LOF(ksfInput)) - 11
            RegPos = CInt(LOF(ksfInput)) - 7
            FileGet(ksfInput, licNumUsers, 1)
            FileGet(ksfInput, licTrial, 97)
            FileGet(ksfInput, licFlags, NumBytes)
            FileGet(ksfInput, licExpDate, RegPos)
            If LOF(ksfInput) > 99 Then
                FileGet(ksfInput, licRegistered, 97)
                FieldNum = CInt(LOF(ksfInput)) - 7
                'Read the ExpDate(Double)
                FileGet(ksfInput, ExpDate, FieldNum)
            End If
        Catch
        Finally
            FileClose(ksfInput)
        End Try

        ' Read the data from the registration file
        Try
            FileOpen(ksfInput, RegFilePath, OpenMode.Binary)
            ' The first hop into the registration file is derived from the version and serial
            ' number; each value read after it is a Short holding the byte position of the next
            ' field.
            FieldNum = CInt(Fix((licVersion - 2) * 100 + (SysInfo.SerialNumber Mod CInt(licVersion * 100)) \ 5))
            strFieldName = RegFilePath
            ' Exit Sub inside the Try still runs the Finally that closes the file; the outputs
            ' stay at their defaults, although LicDate and possibly ExpDate are already set.
            If FieldNum < 1 Or FieldNum > LOF(ksfInput) Then Exit Sub
            FileGet(ksfInput, RegByte, FieldNum)

            FieldNum = RegByte
            If FieldNum < 1 Or FieldNum > LOF(ksfInput) Then Exit Sub
            FileGet(ksfInput, RegDouble, FieldNum)

            ' CheckSum is computed here but not compared anywhere below.
            CheckSum = CInt(RegDouble / 7)

            ' Len of a Double is 8, so this points at the Short stored just after the Double,
            ' which holds the next hop.
            FieldNum = FieldNum + Len(RegDouble)
            If FieldNum < 1 Or FieldNum > LOF(ksfInput) Then Exit Sub
            FileGet(ksfInput, RegByte, FieldNum)

            ' Read in the product identification length then read in the ProductID
            FieldNum = RegByte
            If FieldNum < 1 Or FieldNum > LOF(ksfInput) Then Exit Sub
            FileGet(ksfInput, RegByte, FieldNum)

            ' The length Short must lie between 0 and 128; a zero length gives an empty product ID
            ' and skips the string read.
            If RegByte < 0 Or RegByte > 128 Then Exit Sub
            FieldNum = FieldNum + Len(RegByte)

            If RegByte > 0 Then
                ' Space(RegByte) sizes the buffer, so FileGet reads exactly that many bytes before
                ' KSDecrypt undoes the byte shift.
                sFieldData = Space(RegByte)
                If FieldNum < 1 Or FieldNum > LOF(ksfInput) Then Exit Sub
                FileGet(ksfInput, sFieldData, FieldNum)
                sProdID = KSDecrypt(sFieldData)
            Else
                sFieldData = ""
                sProdID = ""
            End If

            FieldNum = FieldNum + Len(sFieldData)
            If FieldNum < 1 Or FieldNum > LOF(ksfInput) Then Exit Sub
            FileGet(ksfInput, RegByte, FieldNum)

            ' Read in the number of users
            FieldNum = RegByte
            If FieldNum < 1 Or FieldNum > LOF(ksfInput) Then Exit Sub
            FileGet(ksfInput, RegDouble, FieldNum)
            ' For example, a stored 128 gives (128+2)/13-5 = 5 users, which must also match the
            ' user count from the license file below.
            UserCount = CInt((RegDouble + 2) / 13 - 5)

            FieldNum = FieldNum + Len(RegDouble)
            If FieldNum < 1 Or FieldNum > LOF(ksfInput) Then Exit Sub
            FileGet(ksfInput, RegByte, FieldNum)

            FieldNum = RegByte
            If FieldNum < 1 Or FieldNum > LOF(ksfInput) Then Exit Sub
            sFieldData = Space(1)
            FileGet(ksfInput, sFieldData, FieldNum)
            ' A type byte of 1 to 4 sets the two flags: odd values mean trial and 3 or 4 mean type
            ' 1. Any other value leaves both flags at 0.
            If sFieldData = Chr(1) Then
                TrialFlag = 1
                TypeFlag = 0
            ElseIf sFieldData = Chr(2) Then
                TrialFlag = 0
                TypeFlag = 0
            ElseIf sFieldData = Chr(3) Then
                TrialFlag = 1
                TypeFlag = 1
            ElseIf sFieldData = Chr(4) Then
                TrialFlag = 0
                TypeFlag = 1
            Else
                If FieldNum < 1 Or FieldNum > LOF(ksfInput) Then Exit Sub
            End If

        Catch
        Finally
            FileClose(ksfInput)
        End Try

        SerialNumber = SysInfo.SerialNumber

        ' Trial status is taken only if Trial2 matches Trial. For Trial = 12005, (12005+13)\3 =
        ' 4006, plus 23 is 4029, times 2 is 8058, so Trial2 must be 8058, and |Trial| must exceed
        ' 12000.
        If ((((SysInfo.Trial) + 13) \ 3 + 23) * 2 = (SysInfo.Trial2)) And (Math.Abs(SysInfo.Trial) > 12000) Then
            TrialStatus = TrialFlag
        End If

        ' The user count is accepted only when the license file, the system record and its negated
        ' copy, and the registration file all agree.
        If licNumUsers = (SysInfo.NumUsers Mod 255) \ 3 And _
            SysInfo.NumUsers = -SysInfo.NumUsers2 AndAlso _
            licNumUsers = UserCount Then
            NumUsers = UserCount
        End If

        ' The product ID becomes the type string only when the sign of Trial and the presence of
        ' "D" both agree with TypeFlag.
        If ((SysInfo.Trial < 0) = (TypeFlag = 1)) And _
            ((InStr(sProdID, "D") > 0) = (TypeFlag = 1)) Then
            SysTypeStr = sProdID
        End If

        Registered = (licRegistered = (((SysInfo.SerialNumber + 29) \ 2 - 1) * 3 - 999999999))
        ' This overwrites any ExpDate read inside the size check with the Double read from the
        ' last eight bytes.
        ExpDate = licExpDate

    End Sub

    '-----------------------------------------------------
    'This sub checks the ProductID against the Version and Serial
    'and stores the encrypted license information in the registry.
    '-----------------------------------------------------
    Public Function SetLicense(ByRef sVersion As String, _
    ByRef sSerialNumber As String, _
    ByRef sProdID As String) As Integer

        Dim c As Integer, TempStr As String, TempProd As String, Temp As String
        Dim ProdID_Alpha As String, sSerialNumber_Alpha As String
        Dim TempPass As String, TempValue As Double, TempNum As Integer, TempByte As Integer
        Dim NumUsers As Short, sFlags As String
        Dim Simple As Functions.Simple3Des, Version As Boolean, Ver As String

        'Remove everything that isn't a letter or number.
        TempProd = sProdID
        ProdID_Alpha = ""

        For c = 1 To Len(TempProd)
            TempStr = Mid$(TempProd, c, 1)
            ' Only digits and uppercase letters are kept, so dashes, spaces and lowercase letters
            ' typed by the user are dropped.
            If (TempStr >= "0" And TempStr <= "9") Or (TempStr >= "A" And TempStr <= "Z") Then
                ProdID_Alpha = ProdID_Alpha & TempStr
            End If
        Next c

        If Len(ProdID_Alpha) = 0 Then
            'Ask the user if they want to blank the license information
            If MsgBox("Product ID is blank." & vbCrLf & "Would you like to remove the license information?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\DALTETEC\KeystrokePOS", "LicenseInfo", "")
            End If
            ' Both early exits return the default 0; only a completed registry write returns 1.
            Exit Function
        End If

        If Len(ProdID_Alpha) < 10 Then
            MsgBox("Invalid Product ID", MsgBoxStyle.Exclamation)
            Exit Function
        End If

        If sVersion.Length > 5 Then
            Ver = RTrim(Left(sVersion, 5))
        Else
            Ver = sVersion
        End If
        ' String comparison of the first five characters of the version.
        If ((Ver) < "7.11") Then
            Version = False
        Else
            Version = True
        End If

        'Remove all the characters except the Numbers from SerialNumber
        RemoveCharacter(Ver, ".")
        sSerialNumber_Alpha = ""
        For c = 1 To Len(sSerialNumber)
            TempStr = Mid$(sSerialNumber, c, 1)
            If (TempStr >= "0" And TempStr <= "9") Then
                sSerialNumber_Alpha = sSerialNumber_Alpha & TempStr
            End If
        Next
        TempPass = Ver & sSerialNumber_Alpha

        'DECRYPT the ProdID
        ProdID_Alpha = DecryptProdID(TempPass, ProdID_Alpha, 25)
        ' A blank result means DecryptProdID rejected the input; the required length is 25
        ' characters.
        If QPNull(ProdID_Alpha) Then Exit Function
        ' DecryptProdID has already displayed an error message

        ' Get the Base 30 value from the decrypted ProdID and compare with Serial Number.
        Temp = Mid$(ProdID_Alpha, 5, 4)
        Temp = CStr(Base30Lng(Temp))
        If Temp <> sSerialNumber_Alpha Then
            MsgBox("Invalid Product ID for this Version/Serial Number", MsgBoxStyle.Exclamation)
            Exit Function
        End If

        Temp = Left$(ProdID_Alpha, 4)
        TempValue = Base30Lng(Temp)

        ' Read the NumUsers, Flags
        Temp = Mid$(ProdID_Alpha, 9, 2)
        TempNum = Base30Lng(Temp)
        ' The two-character value packs the user count above bit 4 and flag bits below it. For
        ' example, 49 gives 3 users and bit 1, which produces the prefix "D3".
        NumUsers = CShort(TempNum \ 16)

        ' Read the flag bytes
        sFlags = ""

        Temp = Mid$(ProdID_Alpha, 11)
        ' Each two-character pair is a base-30 index into ksCharTable. When the pair's value
        ' exceeds the table length, only the pair's second character is used as the index.
        For c = 1 To Len(Temp) Step 2
            TempStr = Mid$(Temp, c, 2)
            TempByte = Base30Lng(TempStr)
            If TempByte > Len(ksCharTable) Then
                TempByte = Base30Lng(Right$(TempStr, 1))
            End If
            If (TempByte > 0) And (TempByte <= Len(ksCharTable)) Then
                sFlags = sFlags & Mid$(ksCharTable, TempByte, 1)
            End If
        Next c

        'Getting License Type
        If NumUsers = 11 Then NumUsers = -1
        If (TempNum And &H4) <> 0 Then
            sFlags = "W" & sFlags
        End If
        ' A user count of 11 becomes -1 and is shown as "S", 0 is shown as "N", and any other
        ' count is written as digits.
        If (NumUsers = -1 Or NumUsers = 11) Then
            sFlags = "S" & sFlags
        ElseIf NumUsers = 0 Then
            sFlags = "N" & sFlags
        Else
            sFlags = CStr(NumUsers) & sFlags
        End If
        If (TempNum And &H2) <> 0 Then
            sFlags = "T" & sFlags
        End If
        ' Prefixes are added in reverse order, so the finished string reads D or U, then optional
        ' T, then the user code, then optional W, then the decoded flag characters.
        If (TempNum And &H1) <> 0 Then
            sFlags = "D" & sFlags
        Else
            sFlags = "U" & sFlags
        End If

        ' Write out the serial number and flags to the registry
        ProdID_Alpha = Functions.GetMotherboardSerialNumber()
        Simple = New Functions.Simple3Des(ProdID_Alpha)
        ProdID_Alpha = Simple.EncryptData("DigitalSignController")
        Simple = Nothing
        ' The serial is left-padded to seven digits and, if longer, keeps its last seven: "1234"
        ' becomes "0001234".
        sSerialNumber_Alpha = Right$(StrDup(7, "0") + sSerialNumber_Alpha, 7)

        Simple = New Functions.Simple3Des(ProdID_Alpha)
        TempStr = Simple.EncryptData("KS" & sSerialNumber_Alpha & sFlags)
        Simple = Nothing

        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\DALTETEC\KeystrokePOS", "LicenseInfo", TempStr)
        Return 1

    End Function

    'With FilePosition, This sub. returns the UDT structure stored in the FieldsFile
    Public Sub FileGetSysInfo(ByVal FileNum As Integer, ByVal RecNum As Integer, ByRef SysInfo As udtSysInfo)

        Dim ByteArray(ksSysInfoLen - 1) As Byte

        ' The two False arguments read a fixed-size array with no length prefix, so exactly 64 raw
        ' bytes are loaded.
        FileGet(FileNum, ByteArray, RecNum, False, False)
        SysInfo.Trial = BitConverter.ToInt16(ByteArray, 0)
        SysInfo.NumUsers = BitConverter.ToInt16(ByteArray, 2)
        SysInfo.SerialNumber = BitConverter.ToInt32(ByteArray, 4)
        SysInfo.Custom = BitConverter.ToInt32(ByteArray, 8)
        SysInfo.CreatedDate = BitConverter.ToDouble(ByteArray, 12)
        SysInfo.Trial2 = BitConverter.ToInt16(ByteArray, 20)
        SysInfo.NumUsers2 = BitConverter.ToInt16(ByteArray, 22)
        ' Five bytes of version text and 35 filler bytes complete the 64-byte record.
        SysInfo.Version = System.Text.Encoding.UTF8.GetString(ByteArray, 24, 5)
        SysInfo.Blank = System.Text.Encoding.UTF8.GetString(ByteArray, 29, 35)


    End Sub

    Public Function Base30Lng(ByRef sText As String) As Integer
        Dim ReturnValue As Integer, Power As Integer, Pos As Integer, CharValue As Integer

        ' This function returns the base 30 value for a string passed to it.

        ReturnValue = 0
        ' Digits are read from the rightmost character, which has power 0. For example, "32" is
        ' 1*30 + 0 = 30.
        For Power = 0 To Len(sText) - 1
            Pos = Len(sText) - Power
            CharValue = InStr(ksBase30CharTable, Mid$(sText, Pos, 1))
            ' Only accept valid characters
            If CharValue = 0 Then CharValue = 1
            ReturnValue = ReturnValue + (CharValue - 1) * CInt(30 ^ Power)
        Next Power
        Base30Lng = ReturnValue
    End Function

    Public Function Exist(ByRef FileName As String) As Boolean

        ' Dir returns "" when nothing matches, so a non-empty result means a normal file was
        ' found.
        Exist = Dir(FileName, FileAttribute.Normal) > ""

    End Function

    Public Function Exists(ByRef FileName As String) As Boolean
        ' Same test as Exist; ReadLicInfo uses this name.
        Exists = Dir(FileName, FileAttribute.Normal) > ""
    End Function

    'Decodes a string by adding 40 plus twice the character position to each character value (0-255)
    Public Function KSDecrypt(ByRef Text As String) As String
        Dim ByteArray As Byte()
        Dim Pos As Integer, sNum As Integer
        Dim TString As String

        ByteArray = System.Text.Encoding.Unicode.GetBytes(Text)
        ' Only the low byte of each UTF-16 code unit is shifted. For example, "A" (65) in position
        ' 1 becomes 65+40+2 = 107, which is "k".
        For Pos = 0 To UBound(ByteArray) Step 2 'For uni-code jump to 2
            sNum = 1 + Pos \ 2
            ByteArray(Pos) = (ByteArray(Pos) + 40 + sNum * 2) Mod 256
        Next
        TString = System.Text.Encoding.Unicode.GetString(ByteArray)
        Return TString
    End Function

    'Removes the first occurrence of a Character in the Text & Returns the CharPos
    Public Function RemoveCharacter(ByRef Text As String, ByRef Character As String) As Integer
        Dim Pos As Integer
        Pos = InStr(Text, Character)
        If Pos > 0 Then
            RemoveCharacters(Text, Pos, 1)
        End If
        RemoveCharacter = Pos
    End Function

    'Removes the passed Number of Characters starting from CharPos (or) removes from the end.
    Public Sub RemoveCharacters(ByRef Text As String, ByRef sXPos As Integer, ByRef NumChars As Integer)
        Dim XPos As Integer, EndXPos As Integer
        ' An XPos of -1 counts back from the end: "abcde" with NumChars 2 gives XPos 4 and leaves
        ' "abc".
        If sXPos = -1 Then
            XPos = Len(Text) - NumChars + 1
        Else
            XPos = sXPos
        End If
        EndXPos = XPos + NumChars
        If EndXPos < 1 Then Exit Sub
        ' When the span reaches past the end, everything from XPos onward is cut: "7.12" with XPos
        ' 2 and NumChars 1 keeps "7" and "12".
        If EndXPos <= Len(Text) Then
            If XPos > 1 Then
                'Add the Left Side & Right Side
                Text = Left(Text, XPos - 1) & Mid$(Text, EndXPos)
            Else
                'Add only the Right Side
                Text = Mid$(Text, EndXPos)
            End If
        Else
            If XPos > 1 Then
                'Add the Left Side & Just skip the Right Side
                Text = Left(Text, XPos - 1)
            Else
                Text = ""
            End If
        End If
    End Sub

    'Replaces the passed text beginning from XPos with NewText
    Public Sub ReplaceCharacters(ByRef Text As String, ByVal XPos As Integer, ByVal NumChars As Integer, ByVal NewText As String)
        Dim EndXPos As Integer
        EndXPos = XPos + NumChars
        If XPos > 0 Then
            If Len(NewText) > 0 Then
                If EndXPos <= Len(Text) Then
                    If XPos > 1 Then
                        Text = Left(Text, XPos - 1) & NewText & Mid$(Text, EndXPos)
                    Else
                        Text = NewText & Mid$(Text, EndXPos)
                    End If
                Else
                    If XPos > 1 Then
                        Text = Left(Text, XPos - 1) & NewText
                    Else
                        Text = NewText
                    End If
                End If
            Else
                'NewText is "" or Nothing, so Remove Characters from XPos
                RemoveCharacters(Text, XPos, NumChars)
            End If
        End If
    End Sub

    Public Function QPNull(ByRef Text As String) As Boolean
        'Checks if the passed String has Length
        If Len(Trim(Text)) = 0 Then
            QPNull = True
        Else
            QPNull = False
        End If
    End Function

    'Encodes a string by subtracting 40 plus twice the character position from each character value,
    'wrapping the result into 0-255
    Public Function KSEncrypt(ByRef Text As String) As String
        Dim ByteArray As Byte()
        Dim Pos As Integer, sNum As Integer
        Dim TString As String

        ByteArray = System.Text.Encoding.Unicode.GetBytes(Text)
        For Pos = 0 To UBound(ByteArray) Step 2 'For uni-code jump to 2
            sNum = 1 + Pos \ 2
            ' Adding 256 before the second Mod keeps negative differences in 0 to 255, which makes
            ' this the exact inverse of KSDecrypt for the same low bytes.
            ByteArray(Pos) = (((ByteArray(Pos) - 40 - sNum * 2) Mod 256) + 256) Mod 256
        Next
        TString = System.Text.Encoding.Unicode.GetString(ByteArray)
        Return TString
    End Function

#End Region

End Module
