Imports System.Globalization
Imports System.Threading
Imports SecureIPChat

''' <summary>The rules the jobs rest on: ciphers, seed strings, address ranges, sizes, rooms, the log.</summary>
Public Class RulesTests

    Private ReadOnly cipher As New RijndaelCipher()
    Private Const Salt As String = "MPMmPPMmMp"
    Private Const Vector As String = "MPmMPPMmpMPMmPmP"

    <Fact>
    Public Sub RijndaelTextAndBytesRoundTrip()
        ' The text includes non-ASCII characters, so the round trip also checks the text encoding.
        ' Each decrypt has to repeat every parameter of its encrypt, including the iteration
        ' count.
        Dim secret As String = cipher.Encrypt("Grüße, world", "key", Salt, 256, 1000, Vector, "SHA1")
        Assert.Equal("Grüße, world", cipher.DecryptString(secret, "key", Salt, 256, 1000, Vector, "SHA1"))

        ' The data is 20000 bytes cycling through 0 to 250, which covers many cipher blocks.
        Dim data As Byte() = Enumerable.Range(0, 20000).Select(Function(i) CByte(i Mod 251)).ToArray()
        ' With the last argument True, Encrypt returns text. With False, it returns the raw bytes.
        ' Each form has its own decrypt.
        Dim sealed As String = CStr(cipher.Encrypt(data, "key", Salt, 256, 1200, Vector, "SHA1", True))
        Assert.Equal(data, cipher.DecryptToBytes(sealed, "key", Salt, 256, 1200, Vector, "SHA1"))
        Dim raw As Byte() = CType(cipher.Encrypt(data, "key", Salt, 256, 1200, Vector, "SHA1", False), Byte())
        Assert.Equal(data, cipher.Decrypt(raw, "key", Salt, 256, 1200, Vector, "SHA1"))

        ' Any exception counts as a pass here.
        Assert.ThrowsAny(Of Exception)(Function() cipher.DecryptString(secret, "other key", Salt, 256, 1000, Vector, "SHA1"))
    End Sub

    <Fact>
    Public Sub RsaRoundTripAndWrongKey()
        Dim mine As Keypair = Keypair.CreateNewKeys()
        Dim other As Keypair = Keypair.CreateNewKeys()
        Dim sealed As Byte() = RsaCrypto.EncryptText("nick", mine.Publickey).GetBytes()
        Assert.Equal("nick", RsaCrypto.DecryptData(sealed, mine.PrivateKey).GetText())
        ' A wrong private key may either throw or yield other text; the test passes either way, as
        ' long as the result is not "nick".
        Dim wrong As String = Nothing
        Try
            wrong = RsaCrypto.DecryptData(sealed, other.PrivateKey).GetText()
        Catch ex As Exception
        End Try
        Assert.NotEqual("nick", wrong)
    End Sub

    <Fact>
    Public Sub SeedStringLengthFollowsKeySize()
        ' A nonzero first argument fixes the length, as 16 gives 16. With 0, the key size picks
        ' it: 1024 gives 50, 2048 gives 90, 4096 gives 150 and 8192 gives 250. The size 65 gives
        ' 50, like 1024.
        Assert.Equal(16, ChatUtilities.BuildSeedString(16, 0).Length)
        Assert.Equal(50, ChatUtilities.BuildSeedString(0, 1024).Length)
        Assert.Equal(90, ChatUtilities.BuildSeedString(0, 2048).Length)
        Assert.Equal(150, ChatUtilities.BuildSeedString(0, 4096).Length)
        Assert.Equal(250, ChatUtilities.BuildSeedString(0, 8192).Length)
        Assert.Equal(50, ChatUtilities.BuildSeedString(0, 65).Length)
        Assert.Matches("^[MPmp]+$", ChatUtilities.BuildSeedString(0, 2048))
    End Sub

    <Fact>
    Public Sub MixerWithADifficultyAboveOneOrBelowZeroStillMixes()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Dim mixer As New RandomTextMixer()
        mixer.SetFirstSource("abc")
        mixer.SetSecondSource("xyz")
        mixer.SetRepeatCount(12)
        ' From the seventh character on, difficulty 1 scales above 1.
        Assert.Equal("xxxxaa", mixer.Generate(1).Substring(6))
        ' The call runs on a task with a five-second wait, so a hang fails the test instead of
        ' blocking it.
        Dim negative As Tasks.Task(Of String) = Tasks.Task.Run(Function() mixer.Generate(-1))
        Assert.True(negative.Wait(5000), "a negative difficulty hangs")
        ' The result must be 12 characters, drawn from the two sources or upper-case forms of
        ' "abc".
        Assert.Matches("^[abcABCxyz]{12}$", negative.Result)
    End Sub

    <Fact>
    Public Sub PrivateAddressRanges()
        ' The bounds checked are 10.x, 127.x, 172.16 through 172.31 and 192.168. Just outside
        ' them, 172.15, 172.32 and 192.169 must be rejected.
        For Each inside As String In {"10.1.2.3", "127.0.0.1", "172.16.0.1", "172.31.255.255", "192.168.1.20"}
            Assert.True(ChatUtilities.IsPrivateAddress(inside), inside)
        Next
        For Each outside As String In {"8.8.8.8", "172.15.0.1", "172.32.0.1", "192.169.1.1", "192.18.0.1", "11.0.0.1"}
            Assert.False(ChatUtilities.IsPrivateAddress(outside), outside)
        Next
    End Sub

    <Fact>
    Public Sub FileSizeUnitsChangeAboveEachBound()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        ' Each unit holds values up to and including 1024 of itself. So 1024 bytes stays in bytes,
        ' 1025 becomes 1.00 KB, and 1048576 is still 1024.00 KB.
        Assert.Equal("1024 Bytes", ChatUtilities.FormatFileSize(1024))
        Assert.Equal("1.00 KB", ChatUtilities.FormatFileSize(1025))
        Assert.Equal("1024.00 KB", ChatUtilities.FormatFileSize(1048576))
        Assert.Equal("1.00 MB", ChatUtilities.FormatFileSize(1048577))
        Assert.Equal("1.00 GB", ChatUtilities.FormatFileSize(1073741825))

        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(file, New Byte(2047) {})
        Assert.Equal("2.00 KB", ChatUtilities.FormatFileSize(file))
        Using sparse As New IO.FileStream(file, IO.FileMode.Open) ' a file above 2 GB, as a transfer may offer
            ' 3 GB is beyond the Integer range, so GetFileSize and FormatFileSize must handle Long
            ' sizes.
            sparse.SetLength(3L * 1024 * 1024 * 1024)
        End Using
        Assert.Equal("3.00 GB", ChatUtilities.FormatFileSize(ChatUtilities.GetFileSize(file)))
        IO.File.Delete(file)
        ' The file is deleted first, so the text for a missing file is returned.
        Assert.Equal("File not found", ChatUtilities.FormatFileSize(file))
    End Sub

    <Fact>
    Public Sub RoomMembersCompareNicksWithoutCase()
        Dim members As New GroupMembers()
        Assert.True(members.AddMember("Alice", Nothing))
        ' Nicks are compared without case, so "ALICE" duplicates "Alice", and removing "aLiCe"
        ' removes her.
        Assert.False(members.AddMember("ALICE", Nothing))
        Assert.True(members.MemberExists("alice"))
        Assert.True(members.DeleteMember("aLiCe"))
        Assert.False(members.DeleteMember("alice"))
        Assert.Empty(members.MemberList)
    End Sub

    <Fact>
    Public Sub RoomLogLinesAndNotices()
        Dim room As New Group()
        room.SendMessageToMembers("Bob", "hi")
        ' A line is a bracketed stamp followed by "nick: text".
        Assert.Matches("^\[[^\]]+\] Bob: hi$", room.MessageLog)
        ' Adding a member appends a "[System]" notice on its own CrLf-separated line.
        room.Members.AddMember("Carol", Nothing)
        Dim lines As String() = room.MessageLog.Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal(2, lines.Length)
        Assert.Matches("^\[[^\]]+\] \[System\]: \[Carol\] has connected!$", lines(1))
    End Sub

    ''' <summary>
    ''' A log write cut off as the copy ends (Mono aborts the background threads left, a reader's logging
    ''' among them) shows no box that would hold the copy open; a write that fails shows it.
    ''' </summary>
    <Fact>
    Public Sub LogWriteCutOffShowsNoBoxButAFailedWriteDoes()
        Dim logLock As Object = GetType(ChatUtilities).GetField("LogLock", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim writer As Thread
        ' Holding LogLock makes the writer block inside AppendLogEntry, where it is aborted.
        SyncLock logLock
            writer = New Thread(Sub() ChatUtilities.AppendLogEntry("ErrorLog", "ERRORUnable to read data from the transport connection: interrupted."))
            writer.Start()
            WaitUntil(Function() writer.ThreadState = ThreadState.WaitSleepJoin, "the writer to wait for the log")
            writer.Abort()
        End SyncLock
        Dim ended As Boolean = writer.Join(5000)
        ' If the writer is still alive after five seconds, a box is holding it. The box is
        ' answered so the thread can end before the test fails.
        If Not ended Then AnswerMessageBox("OK")
        Assert.True(ended, "a box held the aborted writer")

        ' A folder that cannot exist makes the write fail, and the box that follows must quote the
        ' lost text.
        writer = New Thread(Sub() ChatUtilities.AppendLogEntry("no/such folder", "lost"))
        writer.Start()
        Assert.Contains("lost", HostServicesKit.Answer("OK"))
        Assert.True(writer.Join(5000))
    End Sub

End Class
