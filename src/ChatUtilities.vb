Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Contains common variables, enums, and methods.
''' </summary>
Partial Friend Module ChatUtilities

    ''' <summary>
    ''' Separates the fields of a message. A control character, so no Base64 payload, key or text can hold it.
    ''' </summary>
    Public FieldSeparator As String = ChrW(31)
    Public MessageTerminator As String = StringLookup.GetString(-930270825)

    Private ReadOnly LogLock As New Object

    ''' <summary>
    ''' Writes a message to the Error Log file in the program directory.
    ''' </summary>
    ''' <param name="Subject">The subject (used in the log file name).</param>
    ''' <param name="Body">The full explanation (such as an exception message).</param>
    Public Sub AppendLogEntry(ByVal Subject As Object, ByVal Body As Object)
        Try
            ' Windows on several threads log at once (two chats that drop together); a second
            ' writer to the same file would fail with a sharing violation.
            SyncLock LogLock
                Dim LogFolder As String = GetExecutableFolder() & "Error Logs\"
                Dim LogFileName As String = LogFolder & Subject & "-" & Now.Day & "-" & Now.Month & "-" & Now.Year & StringLookup.GetString(-930270837)
                If IO.Directory.Exists(LogFolder) = False Then IO.Directory.CreateDirectory(LogFolder)
                If IO.File.Exists(LogFileName) Then
                    Body = vbCrLf & "=====" & Now & vbCrLf & Body
                Else
                    Body = Now & vbCrLf & Body
                End If
                My.Computer.FileSystem.WriteAllText(LogFileName, Body, True)
            End SyncLock
        Catch ex As Threading.ThreadAbortException
            ' Mono aborts a copy's background threads as it ends: the write was cut off, not refused.
        Catch ex As Exception
            MsgBox("Error writing to log: " & Body, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a byte array to the given location.
    ''' </summary>
    ''' <param name="FileName">The file to write to.</param>
    ''' <param name="ByteArr">The byte array containing the file.</param>
    ''' <remarks>Appends to the current data in the file, or creates the file if it doesn't exist.</remarks>
    Public Sub WriteBytesToFile(ByVal FileName As String, ByRef ByteArr As Byte())
        If IO.File.Exists(FileName) = True Then
            My.Computer.FileSystem.WriteAllBytes(FileName, ByteArr, True)
        Else
            My.Computer.FileSystem.WriteAllBytes(FileName, ByteArr, False)
        End If
    End Sub

    ''' <summary>
    ''' An enumeration of the different message codes sent between client and server.
    ''' </summary>
    Public Enum MessageCodes
        ACK = 0
        TEXT = 1
        DISCONNECTED = 2
        GREETING = 3
        GREETINGRESPONSE = 4
        PAGE = 5
        TYPING = 6
        TYPINGCANCEL = 7
        PUBLICKEYSET = 8
        LASTENCRYPTIONKEY = 9
        NICKNAMESET = 10
        NICKNAMESETRESPONSE = 11
        RIJNDAELINITVECTOR = 12
        RIJNDAELSALT = 13
        AUTHREQUEST = 14
        AUTHRESPONSE = 15
        PASSWORDCHANGEREQUEST = 16
        PASSWORDCHANGEREQUESTRESPONSE = 17
        STATUSCHANGE = 18
        TRANSFERFILEREQUEST = 19
        TRANSFERFILEREQUESTRESPONSE = 20
        DATAFILETRANSFER = 21
        DATAFILETRANSFERCOMPLETE = 22
        AUDIOREQUEST = 23
        AUDIOREQUESTRESPONSE = 24
        AUDIOTRANSFER = 25
        AUDIOTRANSFERSTOP = 26
        SCREENSHAREBEGIN = 27
        SCREENSHARESTOP = 28
        SCREENSHAREDATA = 29
        SCREENSHAREDATANEXT = 30
        VIDEOREQUEST = 31
        VIDEOREQUESTRESPONSE = 32
        VIDEOSTOP = 33
        VIDEODATA = 34
        VIDEODATANEXT = 35
        RIJNDAELITERATIONS = 36
        GROUPCHATREQUESTRESPONSE = 37
        GROUPJOINREQUEST = 38
        GROUPJOINREQUESTRESPONSE = 39
        GROUPCHATMESSAGESENDREQUEST = 40
        GROUPCHATMESSAGE = 41
        GROUPLISTGETREQUEST = 42
        GROUPLISTGETRESPONSE = 43
        GROUPMEMBERLISTGETREQUEST = 44
        GROUPMEMBERLISTGETREQUESTRESPONSE = 45
        PUBLICKEYAUTHCHALLENGE = 46
        PUBLICKEYAUTHCHALLENGERESPONSE = 47
    End Enum

    ''' <summary>
    ''' Returns the first address of this machine that lies within the local IP space.
    ''' </summary>
    ''' <returns>The local IP address, or an empty string if none was found.</returns>
    Public Function GetLocalIPAddress() As String
        Dim LocalIP As String = String.Empty
        For Each Address As Net.IPAddress In Net.Dns.GetHostEntry(Net.Dns.GetHostName()).AddressList
            Dim AddressS As String = Address.ToString()
            If IsPrivateAddress(AddressS) Then
                LocalIP = AddressS
                Exit For
            End If
        Next
        Return LocalIP
    End Function

    ''' <summary>
    ''' Returns true if the given IP address is within the local IP space.
    ''' </summary>
    ''' <param name="IpAddrS">The IP address to check.</param>
    ''' <returns>True if the given IP address is within the local IP address range, or false if not.</returns>
    Public Function IsPrivateAddress(ByVal IpAddrS As String) As Boolean
        If IpAddrS.StartsWith("10.") Then Return True  '10.0.0.0 to 10.255.255.255 = Private Network, so Local.
        If IpAddrS.StartsWith("127.") Then Return True  '127.0.0.0 to 127.255.255.255 = the "Loopback" or "Localhost" IP Address range, so this is local.
        If IpAddrS.StartsWith("172.") Then
            Dim Octets = IpAddrS.Split(".")
            Dim SecondOctet = CInt(Octets(1))
            If SecondOctet >= 16 And SecondOctet <= 31 Then Return True '172.16.0.0 to 172.31.255.255 are internal IP Address Ranges.
        End If
        If IpAddrS.StartsWith("192.") Then
            Dim Octets = IpAddrS.Split(".")
            Dim SecondOctet = CInt(Octets(1))
            If SecondOctet = 168 Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Converts a text string based datetime into a datetime object.
    ''' </summary>
    ''' <param name="DateTimeS">The text string to convert.</param>
    ''' <returns>A datetime object based on the text string.</returns>
    ''' <remarks>The text string must be encoded as "YYYY-MM-DD-24H-12M-24S".</remarks>
    Public Function ParseDateTime(ByVal DateTimeS As String) As DateTime
        Dim D1 = DateTimeS.Split("-")
        Return New DateTime(CInt(D1(0)), CInt(D1(1)), CInt(D1(2)), CInt(D1(3)), CInt(D1(4)), CInt(D1(5)))
    End Function

    ''' <summary>
    ''' Returns a random number.
    ''' </summary>
    ''' <param name="Min">The minimum number.</param>
    ''' <param name="Max">The maximum number.</param>
    ''' <returns>A random integer between Min and Max.</returns>
    Public Function RandomInRange(ByVal Min As Integer, ByVal Max As Integer) As Integer
        Dim Result As Integer
        Do
            Randomize()
            Result = CInt(Int(Rnd() * Max) + 1)
        Loop Until Result >= Min
        Return Result
    End Function

    ''' <summary>
    ''' Converts a Datetime object to a text string.
    ''' </summary>
    ''' <param name="D1">The datetime object to convert to a string.</param>
    ''' <returns>A text string containing the date and time, formatted as "YYYY-MM-DD-24H-12M-24S" with no leading zeros.</returns>
    ''' <remarks>This format is needed in order to convert the DateTime back into a DateTime object by another method.</remarks>
    Public Function FormatTimestamp(ByVal D1 As DateTime) As String
        Return D1.Year & "-" & D1.Month & "-" & D1.Day & "-" & D1.Hour & "-" & D1.Minute & "-" & D1.Second
    End Function

    ''' <summary>
    ''' Returns the folder of the current application's executable, ending with a backslash.
    ''' </summary>
    ''' <returns>A string containing the folder of the current application.</returns>
    Public Function GetExecutableFolder()
        Dim currentFoundIndex As Integer = 0
        Dim lastFoundIndex As Integer
        Dim ExePath = System.Reflection.Assembly.GetExecutingAssembly.Location
        Do  'Loop so we find the LAST \ in the path so we get the path where the .exe file is.
            currentFoundIndex = InStr(currentFoundIndex + 1, ExePath, "\", CompareMethod.Text)
            If currentFoundIndex = 0 Then
                Exit Do
            Else
                lastFoundIndex = currentFoundIndex
            End If
        Loop
        If Right(Mid(ExePath, 1, lastFoundIndex), 1) <> "\" Then
            Return Mid(ExePath, 1, lastFoundIndex) + "\"
        Else
            Return Mid(ExePath, 1, lastFoundIndex)
        End If
    End Function

    Public Function BuildSeedString(ByVal RepeatCount As Integer, ByVal KeySize As Integer) As String
        If RepeatCount = 0 Then RepeatCount = GetSeedLength(KeySize)
        Dim TS As New RandomTextMixer()
        TS.SetFirstSource("M")
        TS.SetSecondSource("PM")
        TS.SetRepeatCount(RepeatCount)
        Return TS.Generate(0)
    End Function

    Public Function GetSeedLength(ByVal KeySize As Integer) As Integer
        Select Case KeySize
            Case 1024
                Return 50
            Case 2048
                Return 90
            Case 4096
                Return 150
            Case 8192
                Return 250
            Case Else
                Return 50
        End Select
    End Function

    ''' <summary>
    ''' Returns the SHA-1 hash of the given text as a hexadecimal string.
    ''' </summary>
    Public Function ComputeSha1Hex(ByVal Input As String) As String
        Dim HashBytes As Byte()
        Dim Hasher As New SHA1CryptoServiceProvider()
        HashBytes = Encoding.ASCII.GetBytes(Input)
        HashBytes = Hasher.ComputeHash(HashBytes)
        Dim HexS As String = String.Empty
        For Each B As Byte In HashBytes
            HexS &= B.ToString(StringLookup.GetString(-930270517))
        Next
        Return HexS
    End Function

    ''' <summary>
    ''' Returns the size of a file in bytes.
    ''' </summary>
    ''' <param name="fName">The name of the file.</param>
    ''' <returns>An integer containing the size of the file in bytes.</returns>
    Public Function GetFileSize(ByVal fName As String) As Long
        If IO.File.Exists(fName) Then
            Dim fInfo As New IO.FileInfo(fName)
            Return fInfo.Length
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns a nicely formatted text string of the file size given in bytes.
    ''' </summary>
    ''' <param name="fName">The path and name of the file.</param>
    ''' <returns>A text string with file size, formatted.</returns>
    Public Function FormatFileSize(ByRef fName As String) As String
        If IO.File.Exists(fName) Then
            Dim fInfo As New IO.FileInfo(fName)
            Dim numBytes As Long = fInfo.Length
            If numBytes > 1073741824 Then
                'GB
                Dim GB As Double = fInfo.Length / 1024 / 1024 / 1024
                Return GB.ToString("0.00") + " GB"
            ElseIf numBytes > 1048576 Then
                'MB
                Dim MB As Double = (fInfo.Length / 1024 / 1024)
                Return MB.ToString("0.00") + " MB"
            ElseIf numBytes > 1024 Then
                'KB
                Dim fileSize As Double = fInfo.Length / 1024
                Return fileSize.ToString("0.00") + " KB"
            Else
                'B
                Return CStr(fInfo.Length) + " Bytes"
            End If
        Else
            Return "File not found"
        End If
    End Function

    ''' <summary>
    ''' Returns a nicely formatted text string of the file size given in bytes.
    ''' </summary>
    ''' <param name="FileSize">An integer containing the file size in bytes.</param>
    ''' <returns>A text string containing the file size properly formatted.</returns>
    Public Function FormatFileSize(ByRef FileSize As Long) As String
        Select Case FileSize
            Case Is > 1073741824     'GB
                Dim GB As Double = FileSize / 1024 / 1024 / 1024
                Return GB.ToString("0.00") + " GB"
            Case Is > 1048576        'MB
                Dim MB As Double = (FileSize / 1024 / 1024)
                Return MB.ToString("0.00") + " MB"
            Case Is > 1024                  'KB
                Dim fileSize2 = FileSize / 1024
                Return fileSize2.ToString("0.00") + " KB"
            Case Else                         'B
                Return CStr(FileSize) + " Bytes"
        End Select
    End Function

End Module
