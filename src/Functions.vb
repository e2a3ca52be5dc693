Imports System.Security.Cryptography

Module Functions

    Public Const ksQuoteChar As Char = ControlChars.Quote

    ''' <summary>
    ''' Returns Text unchanged when it is 3 characters or fewer, since the shortest pattern is 4
    ''' long. A Nothing Text throws on the Length check.
    ''' </summary>
    Public Function XmlDecode(ByVal Text As String) As String

        XmlDecode = Text

        If XmlDecode.Length > 3 Then

            XmlDecode = Replace(XmlDecode, "&lt;", "<")
            XmlDecode = Replace(XmlDecode, "&gt;", ">")
            ' This runs after "&lt;" and "&gt;", so "&amp;lt;" becomes "&lt;" rather than "<".
            ' Moving it first would decode such text twice.
            XmlDecode = Replace(XmlDecode, "&amp;", "&")
            ' The percent forms are a separate escape set, and some of them expand to
            ' two-character operators such as "<=", "&&" and "||".
            XmlDecode = Replace(XmlDecode, "%lt;", "<")
            XmlDecode = Replace(XmlDecode, "%le;", "<=")
            XmlDecode = Replace(XmlDecode, "%gt;", ">")
            XmlDecode = Replace(XmlDecode, "%ge;", ">=")
            XmlDecode = Replace(XmlDecode, "%amp;", "&")
            XmlDecode = Replace(XmlDecode, "%and;", "&&")
            XmlDecode = Replace(XmlDecode, "%or;", "||")

        End If

    End Function

    ''' <summary>
    ''' Saturation and Luminance are fractions from 0 to 1, and Hue is in degrees. The strongest
    ''' channel is always Luminance * 255. Example: Hue 120, Saturation 1, Luminance 1 gives 0,
    ''' 255, 0.
    ''' </summary>
    Public Sub GetRGBFromHSL(ByVal Hue As Single, ByVal Saturation As Single, ByVal Luminance As Single, ByRef R As Integer, ByRef G As Integer, ByRef B As Integer)
        Dim fMax, fMid, fMin As Single
        Dim iSextant As Integer
        Dim h, s, l As Single

        h = Hue
        s = Saturation
        l = Luminance

        If s = 0 Then
            ' Achromatic color (gray scale)
            R = l * 255
            G = R
            B = R

        Else

            ' Int rounds down, so 360 degrees gives 6, which is handled with 0. Hues outside
            ' 0 to 420 match no case and leave R, G and B as passed in.
            iSextant = Int(h / 60)        ' 0 to 5 range
            ' f is the distance from the sextant's start, from 0 to 1. For example, 75
            ' degrees gives sextant 1 and f 0.25.
            Dim f As Single = (h / 60) - iSextant

            fMin = l * (1.0F - s)
            fMid = l * (1.0F - (f * s))
            fMax = l * (1.0F - ((1.0F - f) * s))

            Select Case iSextant
                Case 0, 6
                    R = l * 255
                    G = fMax * 255
                    B = fMin * 255
                Case 1
                    R = fMid * 255
                    G = l * 255
                    B = fMin * 255
                Case 2
                    R = fMin * 255
                    G = l * 255
                    B = fMax * 255
                Case 3
                    R = fMin * 255
                    G = fMid * 255
                    B = l * 255
                Case 4
                    R = fMax * 255
                    G = fMin * 255
                    B = l * 255
                Case 5
                    R = l * 255
                    G = fMin * 255
                    B = fMid * 255
            End Select

        End If

        ' Only the upper bound is clamped. A Luminance above 1 is capped here, but negative
        ' inputs are not.
        If R > 255 Then R = 255
        If G > 255 Then G = 255
        If B > 255 Then B = 255

    End Sub

    ''' <summary>
    ''' Returns the SerialNumber of the Win32_OperatingSystem instance, or of the last one if
    ''' there are several. On a WMI error it shows a message and returns an empty string. Other
    ''' exceptions propagate.
    ''' </summary>
    Function GetMotherboardSerialNumber() As String
        Dim DSerial As String = ""
        Try
            Dim win32Os As Management.ManagementObjectSearcher = New _
          Management.ManagementObjectSearcher("root\CIMV2", _
          "SELECT * FROM Win32_OperatingSystem")
            For Each instance As Management.ManagementObject In win32Os.Get()
                DSerial = instance("SerialNumber").ToString()
            Next
        Catch ex As Management.ManagementException
            Windows.Forms.MessageBox.Show("An error occurred while querying for WMI data: " & ex.Message)
        End Try
        Return DSerial
    End Function

    ''' <summary>
    ''' Draws on the window DC, so the rectangle starts at the outer window corner and covers
    ''' the non-client area. Each pass draws a 1-pixel ring, and later passes step inward, so
    ''' BorderWidth 3 gives three nested rings. A BorderWidth of 0 or less draws nothing.
    ''' </summary>
    Sub PaintBorder(ByVal tControl As Control, ByVal BorderColor As Color, ByVal BorderWidth As Integer)
        Dim hWnd As IntPtr = tControl.Handle
        Dim dc As IntPtr
        Dim g As Graphics
        Dim r As Rectangle
        dc = GetWindowDC(hWnd)
        g = Graphics.FromHdc(dc)
        r = New Rectangle(0, 0, tControl.Width, tControl.Height)
        Dim intCount As Integer
        For intCount = 1 To BorderWidth
            If intCount > 1 Then r.Inflate(-1, -1)
            ControlPaint.DrawBorder(g, r, BorderColor, ButtonBorderStyle.Solid)
        Next
        r = Nothing
        ' The Graphics must be disposed before its DC is released.
        g.Dispose()
        g = Nothing
        ' A DC from GetWindowDC has to be released with ReleaseDC for the same window, or the
        ' DC leaks.
        NativeMethods.ReleaseDC(hWnd, dc)
    End Sub

    ''' <summary>
    ''' Triple DES with a key derived from a string. The IV does not depend on Key, so text
    ''' encrypted by one instance decrypts in any other instance built with the same Key.
    ''' </summary>
    Public NotInheritable Class Simple3Des
        Implements IDisposable
        Private TripleDes As New TripleDESCryptoServiceProvider

        ''' <summary>
        ''' SHA-1 yields 20 bytes, and ReDim Preserve cuts or zero-pads the hash to length. A
        ''' 24-byte key gets 4 zero bytes added; an 8-byte IV keeps the first 8 bytes.
        ''' </summary>
        Private Function TruncateHash(ByVal key As String, _
        ByVal length As Integer) As Byte()

            Dim sha1 As New SHA1CryptoServiceProvider

            ' Hash the key 
            Dim keyBytes() As Byte = _
                System.Text.Encoding.Unicode.GetBytes(key)
            Dim hash() As Byte = sha1.ComputeHash(keyBytes)

            ' Truncate or pad the hash 
            ReDim Preserve hash(length - 1)
            Return hash
        End Function

        Sub New(ByVal Key As String)
            ' Initialize the crypto provider.
            TripleDes = New TripleDESCryptoServiceProvider
            ' KeySize and BlockSize are in bits, hence the division by 8. Any Key string
            ' yields a key of the needed length, but Nothing throws.
            TripleDes.Key = TruncateHash(Key, TripleDes.KeySize \ 8)
            TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
        End Sub

        Public Function EncryptData( _
            ByVal PlainText As String) As String

            ' Convert the plaintext string to a byte array. 
            Dim plaintextBytes() As Byte = _
                System.Text.Encoding.Unicode.GetBytes(PlainText)

            ' Create the stream.
            Dim ms As New System.IO.MemoryStream
            ' Create the encoder to write to the stream.
            ms = New System.IO.MemoryStream()
            Dim encStream As New CryptoStream(ms, _
                TripleDes.CreateEncryptor(), _
                System.Security.Cryptography.CryptoStreamMode.Write)

            ' Use the crypto stream to write the byte array to the stream.
            encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
            ' Writes the padded final block. Without it the output lacks its last block and
            ' cannot be decrypted.
            encStream.FlushFinalBlock()

            ' Convert the encrypted stream to a printable string. 
            Return Convert.ToBase64String(ms.ToArray)
        End Function

        Public Function DecryptData( _
            ByVal EncryptedText As String) As String

            ' Every failure returns "", including bad Base64, a wrong key, bad padding or use
            ' after Dispose. That result cannot be told apart from decrypting empty text.
            Try

                ' Convert the encrypted text string to a byte array. 
                Dim encryptedBytes() As Byte = _
                    Convert.FromBase64String(EncryptedText)

                ' Create the stream.
                Dim ms As New System.IO.MemoryStream
                ' Create the decoder to write to the stream.
                ms = New System.IO.MemoryStream()
                Dim decStream As New CryptoStream(ms, _
                    TripleDes.CreateDecryptor(), _
                    System.Security.Cryptography.CryptoStreamMode.Write)

                ' Use the crypto stream to write the byte array to the stream.
                decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
                decStream.FlushFinalBlock()

                ' Convert the plaintext stream to a string. 
                Return System.Text.Encoding.Unicode.GetString(ms.ToArray)
            Catch
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' After this, TripleDes is Nothing, so EncryptData throws and DecryptData returns "".
        ''' </summary>
        Protected Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                TripleDes.Clear()
                TripleDes = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Returns a DC for the entire window, title bar and borders included.
    ''' </summary>
    Public Declare Auto Function GetWindowDC Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr

End Module

''' <summary>
''' The private constructor means only the shared members are used.
''' </summary>
Friend NotInheritable Class NativeMethods
    Private Sub New()
    End Sub

    Public Declare Auto Function SysReleaseDC Lib "user32.dll" Alias "ReleaseDC" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer

    Friend Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
        Return SysReleaseDC(hWnd, hDC)
    End Function

End Class
