''' <summary>
''' Checks KWHash through xUnit facts, each run on a new instance that creates its own random
''' temporary folder and deletes it, with everything in it, on Dispose. WriteFile puts test input
''' into that folder. Hashed builds a KWHash over a path and asserts that GenerateHash succeeds.
''' LargeFile makes a repeatable 2.5 MiB input. The facts cover digest sizes and equality,
''' large-file chunk hashes, round trips through .kwh, XML and legacy files, the text forms, and
''' refusal after disposal.
''' </summary>
Public Class KWHashTests
    Implements IDisposable

    Private ReadOnly dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' One MiB in bytes, the unit that bufferMiB arguments count in.
    ''' </summary>
    Private Const MiB As Integer = 1048576

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(dir, True)
    End Sub

    Private Function WriteFile(ByVal name As String, ByVal bytes As Byte()) As String
        Dim path = IO.Path.Combine(dir, name)
        IO.File.WriteAllBytes(path, bytes)
        Return path
    End Function

    ''' <summary>
    ''' A bufferMiB of 0 picks the one-argument constructor (normal mode); any other value is passed
    ''' as the buffer size, which puts the hash in large file mode.
    ''' </summary>
    Private Function Hashed(ByVal path As String, Optional ByVal bufferMiB As Integer = 0) As KWHash
        Dim kw = If(bufferMiB = 0, New KWHash(path), New KWHash(path, bufferMiB))
        Assert.True(kw.GenerateHash())
        Return kw
    End Function

    ' Two and a half buffers of 1 MiB, with no chunk alike.
    Private Function LargeFile() As String
        ' The upper bound 5 * 1048576 \ 2 - 1 = 2621439 gives 2621440 bytes, and seed 7 yields the
        ' same bytes on every run.
        Dim bytes(5 * MiB \ 2 - 1) As Byte
        Call New Random(7).NextBytes(bytes)
        Return WriteFile("large.bin", bytes)
    End Function

    <Fact>
    Public Sub SavedKwhEqualsTheSameFileOnly()
        Dim path = WriteFile("a.bin", {1, 2, 3})
        Assert.True(Hashed(path).SaveToFile())
        Dim approved = KWHash.LoadFromKWHFile(path & ".kwh")

        ' Changing only the last byte, from 3 to 4, must make the approved hash compare unequal.
        Assert.True(approved = Hashed(path))
        Assert.False(approved = Hashed(WriteFile("b.bin", {1, 2, 4})))
    End Sub

    <Fact>
    Public Sub HashAndCompare()
        Dim abc = Text.Encoding.ASCII.GetBytes("abc")
        ' Indexed by the SHATypes value, so SHA256, SHA384 and SHA512 map to 32, 48 and 64 digest
        ' bytes.
        Dim lengths = {32, 48, 64}
        For Each type In {KWHash.SHATypes.SHA256, KWHash.SHATypes.SHA384, KWHash.SHATypes.SHA512}
            Dim first As New KWHash(abc) With {.SHAType = type}
            Dim second As New KWHash(CType(abc.Clone(), Byte())) With {.SHAType = type}
            Dim other As New KWHash({1}) With {.SHAType = type}
            ' And, not AndAlso, so all three hashes are generated even if one returns False.
            Assert.True(first.GenerateHash() And second.GenerateHash() And other.GenerateHash())
            Assert.Equal(lengths(type), first.HashBytes.Length)
            Assert.True(first = second)
            Assert.True(first <> other)
        Next
        Dim sha256 As New KWHash(abc)
        sha256.GenerateHash()
        Assert.Equal("BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD", sha256.ToHexString())

        Dim sha384 As New KWHash(abc) With {.SHAType = KWHash.SHATypes.SHA384}
        ' The same bytes under another SHAType still differ, so Equals compares the type as well
        ' as the bytes.
        sha384.HashBytes = sha256.HashBytes
        Assert.False(sha256.Equals(sha384))

        ' Empty input throws instead of returning False.
        Assert.Throws(Of KWHashException)(Function() New KWHash(New Byte() {}).GenerateHash())
    End Sub

    <Fact>
    Public Sub LargeFileModeHashesEachBufferAndJoinsThem()
        Dim path = LargeFile()
        Dim bytes = IO.File.ReadAllBytes(path)
        Dim kw = Hashed(path, 1)

        ' Each chunk is hashed as read, so the last one is half a buffer.
        Dim chunks(2)() As Byte
        For i = 0 To 2
            ' Chunk i starts at i * MiB; the last one has 2621440 - 2097152 = 524288 bytes.
            chunks(i) = New Security.Cryptography.SHA256Managed().ComputeHash(bytes, i * MiB, Math.Min(MiB, bytes.Length - i * MiB))
        Next
        Assert.Equal(chunks, kw.LargeFileHashes)
        ' The overall hash is Combine over the chunk hashes, in order.
        Assert.Equal(KWHash.Combine(chunks), kw.HashBytes)
        ' Zero bytes appended within the last chunk make another file, with another hash.
        Assert.False(Hashed(WriteFile("padded.bin", bytes.Concat(New Byte(9) {}).ToArray()), 1) = kw)

        Dim small = WriteFile("small.bin", {1, 2, 3})
        ' A 3-byte file is smaller than one 1 MiB buffer and is refused; a missing file surfaces
        ' as FileNotFoundException, not KWHashException.
        Assert.Throws(Of KWHashException)(Function() New KWHash(small, 1).GenerateHash())
        Assert.Throws(Of IO.FileNotFoundException)(Function() New KWHash(IO.Path.Combine(dir, "missing.bin"), 1).GenerateHash())
    End Sub

    <Fact>
    Public Sub KwhFilesRoundTripAndRejectOthers()
        ' Both a normal-mode hash and a large-mode hash must survive SaveToFile and reload from
        ' OutputFilePath with their mode intact.
        For Each kw In {Hashed(WriteFile("a.bin", {5, 6, 7})), Hashed(LargeFile(), 1)}
            Assert.True(kw.SaveToFile())
            Dim loaded = KWHash.LoadFromKWHFile(kw.OutputFilePath)
            Assert.True(loaded = kw)
            Assert.Equal(kw.LargeFileMode, loaded.LargeFileMode)
        Next

        ' Arbitrary 41 bytes and an empty .kwh file are both rejected.
        Assert.Throws(Of KWHashException)(Function() KWHash.LoadFromKWHBytes(New Byte(40) {}))
        Assert.Throws(Of KWHashException)(Function() KWHash.LoadFromKWHFile(WriteFile("empty.kwh", {})))
    End Sub

    <Fact>
    Public Sub XmlRoundTripsAndRejectsUnknownElements()
        Dim kw = Hashed(WriteFile("a.bin", {5, 6, 7}))
        Assert.True(kw.SaveToXML())
        Assert.True(KWHash.LoadFromXMLFile(kw.OutputFilePath & ".xml") = kw)

        ' XmlSerializer wraps reader exceptions in InvalidOperationException, so the
        ' KWHash-specific error is checked as its inner exception.
        Dim xml = IO.File.ReadAllText(kw.OutputFilePath & ".xml").Replace("</KWHash>", "<Extra>1</Extra></KWHash>")
        Dim thrown = Assert.Throws(Of InvalidOperationException)(Function() KWHash.LoadFromXMLFile(WriteFile("bad.xml", Text.Encoding.UTF8.GetBytes(xml))))
        Assert.IsType(Of KWHashXMLSerializerException)(thrown.InnerException)
    End Sub

    <Fact>
    Public Sub LegacyFilesHoldRawHashes()
        Dim normal = Hashed(WriteFile("a.bin", {5, 6, 7}))
        Dim large = Hashed(LargeFile(), 1)
        ' A legacy file is the raw HashBytes; large mode needs the flag and the buffer size given
        ' explicitly.
        Assert.True(KWHash.CreateFromLegacyHashFile(WriteFile("normal.legacy", normal.HashBytes), False) = normal)
        Assert.True(KWHash.CreateFromLegacyHashFile(WriteFile("large.legacy", large.HashBytes), True, 1) = large)

        Assert.Throws(Of IO.FileNotFoundException)(Function() KWHash.CreateFromLegacyHashFile(IO.Path.Combine(dir, "missing"), False))
    End Sub

    <Fact>
    Public Sub TextForms()
        Dim nl = Environment.NewLine
        Dim kw = KWHash.CreateFromLegacyHashFile(WriteFile("normal.legacy", {10, 255, 1}), False)
        ' ToHexString pads each byte to two upper-case digits, while the Hex format of ToString
        ' prints lower case without padding, and the default format prints decimals joined by ",
        ' ".
        Assert.Equal("0A-FF-01", kw.ToHexString("-"))
        Assert.Equal("Cv8B", kw.ToBase64String())
        Assert.Equal("SHA Type: SHA256" & nl & "Normal Mode" & nl & "a ff 1", kw.ToString(KWHash.ToStringFormats.Hex, " "))
        Assert.Equal("SHA Type: SHA256" & nl & "Normal Mode" & nl & "10, 255, 1", kw.ToString())
        Assert.Equal("SHA Type: SHA256" & nl & "Normal Mode" & nl & "Cv8B" & nl, kw.ToString(KWHash.ToStringFormats.Base64))

        ' 64 bytes read as two 32-byte SHA256 chunk hashes, the first starting with 10 and the
        ' second with 11.
        Dim chunks = New Byte(63) {}
        chunks(0) = 10
        chunks(32) = 11
        Dim large = KWHash.CreateFromLegacyHashFile(WriteFile("large.legacy", chunks), True, 1)
        Dim zeros = String.Join("", Enumerable.Repeat("0", 31))
        ' Each chunk prints under its own numbered heading, followed by vbCrLf and a NewLine.
        Assert.Equal("SHA Type: SHA256" & nl & "Large File Mode" & nl &
                     " - Hash # 1" & nl & "a" & zeros & vbCrLf & nl &
                     " - Hash # 2" & nl & "b" & zeros & vbCrLf & nl, large.ToString(KWHash.ToStringFormats.Hex))
        Assert.Equal("SHA Type: SHA256" & nl & "Large File Mode" & nl &
                     " - Hash # 1" & nl & Convert.ToBase64String(chunks, 0, 32) & nl & vbCrLf & nl &
                     " - Hash # 2" & nl & Convert.ToBase64String(chunks, 32, 32) & nl & vbCrLf & nl, large.ToString(KWHash.ToStringFormats.Base64))
        ' In large mode the hex output begins with the first chunk's 32 bytes, followed by the
        ' second chunk's first byte.
        Assert.StartsWith("0A" & String.Join("", Enumerable.Repeat("00", 31)) & "0B", large.ToHexString())
    End Sub

    <Fact>
    Public Sub DisposedHashRefusesWork()
        Dim kw = Hashed(WriteFile("a.bin", {5, 6, 7}))
        kw.Dispose()
        ' Once disposed, both hashing and formatting throw ObjectDisposedException.
        Assert.Throws(Of ObjectDisposedException)(Function() kw.GenerateHash())
        Assert.Throws(Of ObjectDisposedException)(Function() kw.ToString())
    End Sub

End Class
