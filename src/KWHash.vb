' Computes SHA-256, SHA-384 or SHA-512 hashes of a byte array or a file and keeps them in a KWHash
' that can be written to and read back from a custom binary format, from XML, or from an older
' headerless hash file. Hashing either digests the whole input at once or, in large file mode,
' hashes fixed-size chunks separately and concatenates the chunk hashes into HashBytes.
' Comparison, the equality operators and the text formatters all read HashBytes, LargeFileHashes,
' SHAType and the buffer size, so GenerateHash or a loader must fill them first. After Dispose,
' the members that call CheckDisposed throw ObjectDisposedException.
Imports System.Text
Imports System.Xml.Serialization
Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Equality compares hash content rather than references; disposing only clears references and
''' marks the instance unusable.
''' </summary>
Public Class KWHash
    Implements IEquatable(Of KWHash), IDisposable

    '  SHA Types
    Public Enum SHATypes As Integer
        ''' <summary>
        ''' The numeric value is written as a single byte by SaveToFile and cast back by
        ''' LoadFromKWHBytes, so renumbering these members breaks previously saved binary files.
        ''' </summary>
        SHA256 = 0
        SHA384 = 1
        SHA512 = 2
    End Enum

    ''' <summary>
    ''' Ten-byte marker written first by SaveToFile and compared byte by byte on load; changing it
    ''' makes previously saved files unreadable.
    ''' </summary>
    Public Shared ReadOnly FileSignature As Byte() = New Byte(9) {75, 87, 72, 65, 83, 72, 70, 73, 76, 69}

    Private Sub New()
        SHAType = SHATypes.SHA256
    End Sub

    ''' <summary>
    ''' No paths are set here, so SaveToFile() and SaveToXML() without an argument throw until
    ''' OutputFilePath is assigned.
    ''' </summary>
    Public Sub New(inputBytes As Byte())
        SHAType = SHATypes.SHA256
        Me.InputBytes = inputBytes
    End Sub

    ''' <summary>
    ''' Reads the whole file into memory at construction, so a missing file throws here; the output
    ''' name appends .kwh, e.g. data.bin gives data.bin.kwh.
    ''' </summary>
    Public Sub New(inputPath As String)
        SHAType = SHATypes.SHA256
        Me.InputFilePath = inputPath
        Me.InputBytes = File.ReadAllBytes(Me.InputFilePath)
        Me.OutputFilePath = inputPath + ".kwh"
    End Sub

    ''' <summary>
    ''' Large file mode does not read the file here. The argument is in MiB and is stored as one
    ''' less than the byte count because New Byte(n) allocates n+1 elements; for 4 this stores
    ''' 4194303 and ProcessLargeFile's buffer is exactly 4194304 bytes.
    ''' </summary>
    Public Sub New(inputPath As String, largeFileBufferSize As Integer)
        SHAType = SHATypes.SHA256
        Me.LargeFileMode = True
        Me.InputFilePath = inputPath
        Me.OutputFilePath = inputPath + ".kwh"
        Me.LargeFileBufferSize = (1048576 * largeFileBufferSize) - 1
    End Sub

    Private _largeFileMode As Boolean = False

    Public Property LargeFileMode As Boolean
        Get
            Return Me._largeFileMode
        End Get

        Set(value As Boolean)
            Me._largeFileMode = value
        End Set
    End Property

    ''' <summary>
    ''' Chunk size minus one, in bytes; must be positive before large-mode hashing and is compared
    ''' in Equals when both sides are in large mode.
    ''' </summary>
    Public LargeFileBufferSize As Integer
    ''' <summary>
    ''' Per-chunk hashes in file order; normal-mode hashing leaves this Nothing.
    ''' </summary>
    Public LargeFileHashes As List(Of Byte())

    Public SHAType As SHATypes

    ''' <summary>
    ''' Digest length in bytes for SHAType, used to validate GenerateHash output and to size each
    ''' hash when reading binary files; -1 for a value outside the enum.
    ''' </summary>
    Public ReadOnly Property LengthBySHAType As Integer
        Get
            Me.CheckDisposed()

            Select Case Me.SHAType
                Case KWHash.SHATypes.SHA256
                    Return 32
                Case KWHash.SHATypes.SHA384
                    Return 48
                Case KWHash.SHATypes.SHA512
                    Return 64
                Case Else
                    Return -1
            End Select
        End Get
    End Property

    Public InputFilePath As String

    ''' <summary>
    ''' Not written to XML, so a hash reloaded from XML needs an explicit path to be saved again.
    ''' </summary>
    <XmlIgnore()> _
    Public OutputFilePath As String

    <XmlIgnore()> _
    Public InputBytes As Byte()

    ''' <summary>
    ''' In large file mode this is every chunk hash concatenated, e.g. three SHA-256 chunks give 96
    ''' bytes.
    ''' </summary>
    Public HashBytes As Byte()

    'Generates a SHA hash of the InputBytes or the specified file
    '    InputBytes is filled with the contents of the InputFilePath when creating a new KWHash, or it is specified in the first New overload
    'If successful, returns True, and HashBytes has the bytes of the hash. Use ToString() to obtain a readable output.
    Public Function GenerateHash() As Boolean
        Me.CheckDisposed()

        If Me.LargeFileMode Then
            Return Me.ProcessLargeFile()
        End If

        If Me.InputBytes Is Nothing OrElse Me.InputBytes.Length <= 0 Then
            Throw New KWHashException("No InputBytes have been assigned.")
        End If

        Dim hashManager As Security.Cryptography.HashAlgorithm

        Select Case Me.SHAType
            Case KWHash.SHATypes.SHA256
                hashManager = New SHA256Managed()
            Case KWHash.SHATypes.SHA384
                hashManager = New SHA384Managed()
            Case KWHash.SHATypes.SHA512
                hashManager = New SHA512Managed()
        End Select

        Me.HashBytes = hashManager.ComputeHash(Me.InputBytes)
        hashManager = Nothing

        ' True only when the digest length matches SHAType, e.g. 32 bytes for SHA-256.
        Return Me.HashBytes.Length = Me.LengthBySHAType
    End Function

    ''' <summary>
    ''' Hashes the file in independent chunks of LargeFileBufferSize + 1 bytes instead of one digest
    ''' over the whole file. Example: a 5 MiB file with a 2 MiB buffer gives chunks of 2, 2 and 1
    ''' MiB, three hashes, and 96 bytes of HashBytes for SHA-256. Validation failures throw, while
    ''' any error during reading is caught and reported as False.
    ''' </summary>
    Private Function ProcessLargeFile() As Boolean
        Dim fi As FileInfo = New FileInfo(Me.InputFilePath)

        If Not fi.Exists Then
            Throw New FileNotFoundException("KWHash: Could not find or read the file: " & fi.FullName, fi.FullName)
        End If

        If fi.Length <= 0 Then
            Throw New KWHashException("The specified input file is empty. File: " & fi.FullName)
        End If

        If Me.LargeFileBufferSize <= 0 Then
            Throw New KWHashException("Must specify Large File Buffer Size")
        End If

        ' Files shorter than LargeFileBufferSize are refused rather than hashed as a single chunk.
        If fi.Length < Me.LargeFileBufferSize Then
            Throw New KWHashException("Input file length is less than buffer size. Either use Normal mode, or lower the size of the buffer.")
        End If

        Me.LargeFileHashes = New List(Of Byte())
        Dim abort As Boolean = False

        Dim readBuffer As Byte() = New Byte(Me.LargeFileBufferSize) {}
        Dim hashes As List(Of Byte()) = New List(Of Byte())
        Dim hash As Byte()

        Try
            ' FileShare.None keeps other handles from opening the file while it is being read.
            Using fs As FileStream = New FileStream(fi.FullName, FileMode.Open, FileAccess.Read, FileShare.None, Me.LargeFileBufferSize)
                Dim hashManager As HashAlgorithm

                Select Case Me.SHAType
                    Case KWHash.SHATypes.SHA256
                        hashManager = New SHA256Managed()
                    Case KWHash.SHATypes.SHA384
                        hashManager = New SHA384Managed()
                    Case KWHash.SHATypes.SHA512
                        hashManager = New SHA512Managed()
                End Select

                ' Each Read advances Position, so the loop ends once the last, possibly shorter,
                ' chunk has been consumed.
                Do Until fs.Position = fs.Length
                    ' Only the bytes read are hashed, so a short last chunk keeps the file's length.
                    Dim bytesRead As Integer = fs.Read(readBuffer, 0, readBuffer.Length)
                    hash = hashManager.ComputeHash(readBuffer, 0, bytesRead)
                    hashes.Add(hash)
                Loop

                hashManager = Nothing
            End Using

            ' Results are stored only after the whole file was read; on an exception
            ' LargeFileHashes stays the empty list created above and HashBytes keeps its previous
            ' value.
            Me.LargeFileHashes = hashes
            Me.HashBytes = Combine(hashes.ToArray())
            hashes = Nothing
        Catch ex As Exception
            abort = True
        End Try

        Return Not abort
    End Function

    ''' <summary>
    ''' Checks length first, then scans byte by byte and stops at the first difference.
    ''' </summary>
    Public Shared Function CompareBytes(array1 As Byte(), array2 As Byte()) As Boolean
        If array1.Length <> array2.Length Then
            Return False
        End If

        For i As Integer = 0 To array1.GetUpperBound(0)
            If array1(i) <> array2(i) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Concatenates the arrays in order into one array sized by the sum of their lengths, e.g.
    ''' lengths 32, 32 and 48 give 112 bytes, with the third starting at offset 64.
    ''' </summary>
    Public Shared Function Combine(ByRef arrays As Byte()()) As Byte()
        Dim rv(arrays.Sum(Function(z) z.Length) - 1) As Byte
        Dim j As Integer = 0

        For Each arr In arrays
            Buffer.BlockCopy(arr, 0, rv, j, arr.Length)
            j += arr.Length
        Next

        Return rv
    End Function

    ''' <summary>
    ''' Reads a file holding only raw hash bytes, with no signature or header. In large mode the
    ''' content is cut into consecutive 32-byte hashes; in normal mode the whole content becomes
    ''' HashBytes. SHAType stays SHA-256 and InputFilePath is not set.
    ''' </summary>
    Public Shared Function CreateFromLegacyHashFile(hashFilePath As String, largeMode As Boolean, Optional largeModeBufferSize As Integer = 0) As KWHash
        If Not File.Exists(hashFilePath) Then
            Throw New FileNotFoundException("Could not find file: " & hashFilePath, hashFilePath)
        ElseIf largeMode AndAlso largeModeBufferSize <= 0 Then
            Throw New KWHashException("Must specify Buffer Size")
        End If

        Dim content As Byte() = File.ReadAllBytes(hashFilePath)
        Dim kw As KWHash = New KWHash()

        If largeMode Then
            kw.LargeFileMode = largeMode
            ' Same MiB-minus-one encoding as the large-file constructor, so a size of 1 stores
            ' 1048575.
            kw.LargeFileBufferSize = largeModeBufferSize * 1024 * 1024 - 1
            Dim hashes As List(Of Byte()) = New List(Of Byte())

            Using ms As MemoryStream = New MemoryStream(content)
                ms.Seek(0, SeekOrigin.Begin)

                Do Until ms.Position = ms.Length
                    ' A trailing block shorter than 32 bytes leaves the rest of this array as
                    ' zeros.
                    Dim hash As Byte() = New Byte(31) {}
                    ms.Read(hash, 0, 32)
                    hashes.Add(hash)
                Loop
            End Using

            kw.LargeFileHashes = hashes
            kw.HashBytes = Combine(hashes.ToArray())
        Else
            kw.HashBytes = content
        End If

        Return kw
    End Function

    ''' <summary>
    ''' Appends .xml to the binary output name, e.g. data.bin.kwh becomes data.bin.kwh.xml.
    ''' </summary>
    Public Function SaveToXML() As Boolean
        If String.IsNullOrEmpty(Me.OutputFilePath) Then
            Throw New KWHashException("Must specify OutputFilePath")
        End If

        Return Me.SaveToXML(Me.OutputFilePath & ".xml")
    End Function

    Public Function SaveToXML(path As String) As Boolean
        Me.CheckDisposed()

        If String.IsNullOrEmpty(path) Then
            Throw New KWHashException("Must specify OutputFilePath")
        End If

        Dim xs As XmlSerializer = New XmlSerializer(GetType(KWHash))

        ' StreamWriter creates or overwrites the file; write errors propagate instead of returning
        ' False, unlike SaveToFile.
        Using sw As StreamWriter = New StreamWriter(path)
            xs.Serialize(sw, Me)
        End Using

        xs = Nothing
        Return True
    End Function

    ''' <summary>
    ''' FileMode.Open requires an existing file; the stream is closed after deserialization.
    ''' </summary>
    Public Shared Function LoadFromXMLFile(path As String) As KWHash
        Using fs As FileStream = New FileStream(path, FileMode.Open)
            Return DeserializeXml(fs)
        End Using
    End Function

    ''' <summary>
    ''' The caller keeps the stream, which is read from its current position and left open.
    ''' </summary>
    Public Shared Function LoadFromXMLFile(stream As Stream) As KWHash
        Return DeserializeXml(stream)
    End Function

    ''' <summary>
    ''' The handlers turn every unknown attribute, element or node, and every unreferenced object,
    ''' into a KWHashXMLSerializerException, so XML with extra content is rejected instead of
    ''' silently ignored; a result that is not a KWHash also throws.
    ''' </summary>
    Private Shared Function DeserializeXml(stream As Stream) As KWHash
        Dim xs As XmlSerializer = New XmlSerializer(GetType(KWHash))
        AddHandler xs.UnknownAttribute, AddressOf BadXMLAttrib
        AddHandler xs.UnknownElement, AddressOf BadXMLElement
        AddHandler xs.UnknownNode, AddressOf BadXMLNode
        AddHandler xs.UnreferencedObject, AddressOf XMLUnreferencedObject
        Dim kwh As KWHash = TryCast(xs.Deserialize(stream), KWHash)
        RemoveHandler xs.UnknownAttribute, AddressOf BadXMLAttrib
        RemoveHandler xs.UnknownElement, AddressOf BadXMLElement
        RemoveHandler xs.UnknownNode, AddressOf BadXMLNode
        RemoveHandler xs.UnreferencedObject, AddressOf XMLUnreferencedObject
        xs = Nothing

        If kwh Is Nothing Then
            Throw New KWHashException("failed to deserialize xml")
        End If

        Return kwh
    End Function

    ''' <summary>
    ''' Each handler builds a message with the offending item and its location, then stops
    ''' deserialization by throwing.
    ''' </summary>
    Private Shared Sub BadXMLAttrib(sender As Object, e As XmlAttributeEventArgs)
        Dim sb As StringBuilder = New StringBuilder()
        sb.AppendLine("Failure deserializing XML file. An unknown XML Attribute was encountered.")
        sb.AppendLine("Line Number: " & e.LineNumber)
        sb.AppendLine("Position within Line: " & e.LinePosition)
        sb.AppendLine("Unknown Attribute: " & e.Attr.Name)
        sb.AppendLine("Attribute Value: " & e.Attr.Value)
        sb.AppendLine("Expected Attributes are: " & e.ExpectedAttributes)
        Dim msg As String = sb.ToString()
        sb = Nothing
        Throw New KWHashXMLSerializerException(msg)
    End Sub

    Private Shared Sub BadXMLElement(sender As Object, e As XmlElementEventArgs)
        Dim sb As StringBuilder = New StringBuilder()
        sb.AppendLine("Failure deserializing XML file. An unknown XML Element was encountered.")
        sb.AppendLine("Line Number: " & e.LineNumber)
        sb.AppendLine("Position within Line: " & e.LinePosition)
        sb.AppendLine("Unknown Element: " & e.Element.Name)
        sb.AppendLine("Element Value: " & e.Element.Value)
        sb.AppendLine("Expected Elements are: " & e.ExpectedElements)
        Dim msg As String = sb.ToString()
        sb = Nothing
        Throw New KWHashXMLSerializerException(msg)
    End Sub

    Private Shared Sub BadXMLNode(sender As Object, e As XmlNodeEventArgs)
        Dim sb As StringBuilder = New StringBuilder()
        sb.AppendLine("Failure deserializing XML file. An unknown XML Node was encountered.")
        sb.AppendLine("Line Number: " & e.LineNumber)
        sb.AppendLine("Position within Line: " & e.LinePosition)
        sb.AppendLine("Unknown Node: " & e.Name)
        sb.AppendLine("Node Text: " & e.Text)
        Dim msg As String = sb.ToString()
        sb = Nothing
        Throw New KWHashXMLSerializerException(msg)
    End Sub

    Private Shared Sub XMLUnreferencedObject(sender As Object, e As UnreferencedObjectEventArgs)
        Dim sb As StringBuilder = New StringBuilder()
        sb.AppendLine("Failure deserializing XML file. Unreferenced Object.")
        sb.AppendLine("Object ID: " & e.UnreferencedId)
        Dim msg As String = sb.ToString()
        sb = Nothing
        Throw New KWHashXMLSerializerException(msg)
    End Sub

    ''' <summary>
    ''' Writes to OutputFilePath as it stands, with no extension appended, unlike the XML overload.
    ''' </summary>
    Public Function SaveToFile() As Boolean
        If String.IsNullOrEmpty(Me.OutputFilePath) Then
            Throw New KWHashException("Must specify OutputFilePath")
        End If

        Return Me.SaveToFile(Me.OutputFilePath)
    End Function

    ''' <summary>
    ''' Layout, read back in the same order by LoadFromKWHBytes: signature (10), SHA type (1),
    ''' large-mode flag (1), has-path flag (1), path length in bytes as Int32 (4), UTF-8 path, then
    ''' either buffer size (Int32), hash count (Int32) and the chunk hashes, or the single hash.
    ''' Int32 values use BitConverter's machine byte order.
    ''' </summary>
    Public Function SaveToFile(path As String) As Boolean
        Me.CheckDisposed()

        If String.IsNullOrEmpty(path) Then
            Throw New KWHashException("Must specify file path")
        End If

        Dim bytesToWrite As List(Of Byte) = New List(Of Byte)
        bytesToWrite.AddRange(FileSignature)
        bytesToWrite.Add(Convert.ToByte(Me.SHAType))
        bytesToWrite.Add(Convert.ToByte(Me.LargeFileMode))

        ' In Visual Basic, comparing Nothing with an empty string is True, so a Nothing path is
        ' recorded as absent with length 0.
        Dim hasInputPath As Boolean = Me.InputFilePath <> ""
        ' Counted in UTF-8 bytes rather than characters so the reader can allocate exactly; an
        ' accented letter counts as two bytes.
        Dim pathBytesLength As Integer = If(hasInputPath, Encoding.UTF8.GetByteCount(Me.InputFilePath), 0)
        bytesToWrite.Add(Convert.ToByte(hasInputPath))
        ' The length field is written even without a path, so every later field keeps its position
        ' relative to the flags.
        bytesToWrite.AddRange(BitConverter.GetBytes(pathBytesLength))

        If hasInputPath Then
            bytesToWrite.AddRange(Encoding.UTF8.GetBytes(Me.InputFilePath))
        End If

        If Me.LargeFileMode Then
            bytesToWrite.AddRange(BitConverter.GetBytes(Me.LargeFileBufferSize))
            ' Hashes carry no length of their own; the reader takes their size from SHAType and
            ' their number from this count.
            bytesToWrite.AddRange(BitConverter.GetBytes(Me.LargeFileHashes.Count))

            For Each item As Byte() In Me.LargeFileHashes
                bytesToWrite.AddRange(item)
            Next
        Else
            ' A normal-mode SHA-256 hash without a path gives a 49-byte file: 10 + 1 + 1 + 1 + 4 +
            ' 32.
            bytesToWrite.AddRange(Me.HashBytes)
        End If

        Dim written As Boolean = False

        ' Write failures are swallowed and reported as False.
        Try
            File.WriteAllBytes(path, bytesToWrite.ToArray())
            written = True
        Catch ex As Exception
            written = False
        End Try

        bytesToWrite = Nothing
        Return written
    End Function

    ''' <summary>
    ''' A missing file throws from ReadAllBytes; an empty one throws here.
    ''' </summary>
    Public Shared Function LoadFromKWHFile(path As String) As KWHash
        Dim allBytes As Byte() = File.ReadAllBytes(path)

        If allBytes.Length = 0 Then
            Throw New KWHashException("File is empty or could not be read")
        End If

        Return LoadFromKWHBytes(allBytes)
    End Function

    ''' <summary>
    ''' Reads the SaveToFile layout field by field in the same order, so a change to either method
    ''' must be mirrored in the other.
    ''' </summary>
    Public Shared Function LoadFromKWHBytes(bytes() As Byte) As KWHash
        Dim kw As KWHash = New KWHash()

        Using ms As MemoryStream = New MemoryStream(bytes, False)
            Dim signatureBytes As Byte() = New Byte(FileSignature.Length - 1) {}
            ms.Read(signatureBytes, 0, FileSignature.Length)

            If Not CompareBytes(signatureBytes, FileSignature) Then
                Throw New KWHashException("File is not a valid KWH file")
            End If

            kw.SHAType = CType(ms.ReadByte(), KWHash.SHATypes)
            kw._largeFileMode = Convert.ToBoolean(ms.ReadByte())
            Dim hasInputFilepath As Boolean = Convert.ToBoolean(ms.ReadByte())
            Dim lengthBytes As Byte() = New Byte(3) {}
            ms.Read(lengthBytes, 0, 4)
            Dim pathLength As Integer = BitConverter.ToInt32(lengthBytes, 0)
            lengthBytes = Nothing

            ' The four length bytes were consumed above whatever the flag, so the stream stays
            ' aligned whether or not a path follows.
            If hasInputFilepath AndAlso pathLength > 0 Then
                Dim pathBytes As Byte() = New Byte(pathLength - 1) {}
                ms.Read(pathBytes, 0, pathLength)
                kw.InputFilePath = Encoding.UTF8.GetString(pathBytes)
                pathBytes = Nothing
            End If

            If kw.LargeFileMode Then
                Dim largeBufferBytes As Byte() = New Byte(3) {}
                ms.Read(largeBufferBytes, 0, 4)
                kw.LargeFileBufferSize = BitConverter.ToInt32(largeBufferBytes, 0)
                Dim hashCountBytes As Byte() = New Byte(3) {}
                ms.Read(hashCountBytes, 0, 4)
                Dim hashesCount As Integer = BitConverter.ToInt32(hashCountBytes, 0)
                hashCountBytes = Nothing
                ' SHAType was read earlier, so this is the size of each hash, e.g. 48 bytes for
                ' SHA-384.
                Dim hashSize As Integer = kw.LengthBySHAType
                Dim hashList As List(Of Byte()) = New List(Of Byte())

                For i As Integer = 1 To hashesCount
                    Dim hash As Byte() = New Byte(hashSize - 1) {}
                    ms.Read(hash, 0, hashSize)
                    hashList.Add(hash)
                Next

                kw.LargeFileHashes = hashList
                ' Rebuilt by concatenation, matching what ProcessLargeFile produces.
                kw.HashBytes = Combine(hashList.ToArray())
                hashList = Nothing
            Else
                Dim hashLength As Integer = kw.LengthBySHAType
                Dim hash As Byte() = New Byte(hashLength - 1) {}
                ms.Read(hash, 0, hashLength)
                kw.HashBytes = hash
                hash = Nothing
            End If
        End Using

        Return kw
    End Function

    ''' <summary>
    ''' Binary, Decimal and Hex equal the radix passed to Convert.ToString for each byte; Base64 is
    ''' not a radix and is handled separately.
    ''' </summary>
    Public Enum ToStringFormats
        Binary = 2
        [Decimal] = 10
        Hex = 16
        Base64 = 64
    End Enum

    ''' <summary>
    ''' Decimal bytes separated by comma and space, after the header lines.
    ''' </summary>
    Public Overrides Function ToString() As String
        Me.CheckDisposed()
        Return Me.ToString(ToStringFormats.Decimal, ", ")
    End Function

    ''' <summary>
    ''' Multi-line report: a SHA type line, a mode line, then the bytes. Radix output has no padding
    ''' and hex is lowercase, so byte 10 gives 1010, 10 or a, unlike ToHexString which gives 0A.
    ''' Large mode lists each chunk hash under its own numbered heading. Returns an empty string
    ''' when there is no hash.
    ''' </summary>
    Public Overloads Function ToString(format As ToStringFormats, Optional separator As String = "") As String
        Me.CheckDisposed()

        If Me.HashBytes Is Nothing Then
            Return ""
        End If

        Dim sb As StringBuilder = New StringBuilder()
        sb.AppendLine("SHA Type: " & Me.SHAType.ToString())
        Dim hasSep As Boolean = separator <> ""

        ' Needs LargeFileHashes to be filled; HashBytes alone is not used here.
        If Me.LargeFileMode Then
            sb.AppendLine("Large File Mode")

            For i As Integer = 0 To Me.LargeFileHashes.Count - 1
                sb.AppendLine(" - Hash # " & (i + 1))

                Select Case format
                    Case ToStringFormats.Binary, ToStringFormats.Decimal, ToStringFormats.Hex
                        Dim bytes As Byte() = Me.LargeFileHashes.Item(i)
                        Dim indexLimit As Integer = bytes.GetUpperBound(0)

                        For j As Integer = 0 To indexLimit
                            sb.Append(Convert.ToString(bytes(j), format))
                            ' The separator goes between bytes only, never after the last one.
                            If hasSep AndAlso j <> indexLimit Then sb.Append(separator)
                        Next

                    Case ToStringFormats.Base64
                        sb.AppendLine(Convert.ToBase64String(Me.LargeFileHashes.Item(i)))
                End Select

                ' Appending a CRLF with AppendLine leaves a blank line between chunk entries.
                sb.AppendLine(vbCrLf)
            Next
        Else
            sb.AppendLine("Normal Mode")

            Select Case format
                Case ToStringFormats.Binary, ToStringFormats.Decimal, ToStringFormats.Hex
                    Dim indexLimit As Integer = Me.HashBytes.GetUpperBound(0)

                    For j As Integer = 0 To indexLimit
                        sb.Append(Convert.ToString(Me.HashBytes(j), format))
                        If hasSep AndAlso j <> indexLimit Then sb.Append(separator)
                    Next

                Case ToStringFormats.Base64
                    sb.AppendLine(Convert.ToBase64String(Me.HashBytes))
            End Select
        End If

        Dim rv As String = sb.ToString()
        sb = Nothing
        Return rv
    End Function

    Public Function ToHexString(Optional separator As String = "") As String
        Me.CheckDisposed()
        Return KWHash.ToHexString(Me, separator)
    End Function

    ''' <summary>
    ''' Uppercase two-digit hex per byte of HashBytes, which in large mode covers all chunk hashes;
    ''' bytes 10 and 255 with separator - give 0A-FF. Nothing, or a missing hash, yields an empty
    ''' string.
    ''' </summary>
    Public Shared Function ToHexString(kwh As KWHash, Optional separator As String = "") As String
        KWHash.CheckDisposed(kwh)

        If kwh Is Nothing OrElse kwh.HashBytes Is Nothing Then
            Return ""
        End If

        Dim sb As StringBuilder = New StringBuilder()
        Dim bytes As Byte() = kwh.HashBytes

        For i As Integer = 0 To bytes.GetUpperBound(0)
            Dim b As Byte = bytes(i)
            sb.Append(b.ToString("X2"))

            If separator <> "" AndAlso i <> bytes.GetUpperBound(0) Then
                sb.Append(separator)
            End If
        Next

        Dim rv As String = sb.ToString()
        sb = Nothing
        Return rv
    End Function

    Public Function ToBase64String() As String
        Me.CheckDisposed()
        Return KWHash.ToBase64String(Me)
    End Function

    ''' <summary>
    ''' Base64 of HashBytes without line breaks; an empty string when there is no hash.
    ''' </summary>
    Public Shared Function ToBase64String(kwh As KWHash) As String
        KWHash.CheckDisposed(kwh)

        If kwh Is Nothing OrElse kwh.HashBytes Is Nothing Then
            Return ""
        End If

        Return Convert.ToBase64String(kwh.HashBytes, Base64FormattingOptions.None)
    End Function

    ''' <summary>
    ''' Both sides must exist, have hashes and share SHAType, so Nothing = Nothing is False. When
    ''' both are in large mode, buffer size, chunk count and each chunk hash must also match;
    ''' HashBytes is compared last in every case.
    ''' </summary>
    Public Shared Overloads Function Equals(first As KWHash, second As KWHash) As Boolean
        KWHash.CheckDisposed(first)
        KWHash.CheckDisposed(second)

        If first Is Nothing Or second Is Nothing Then
            Return False
        ElseIf first.HashBytes Is Nothing Or second.HashBytes Is Nothing Then
            Return False
        ElseIf first.SHAType <> second.SHAType Then
            Return False
        End If

        ' If only one side is in large mode, the concatenated HashBytes alone decides.
        If first.LargeFileMode AndAlso second.LargeFileMode Then
            If first.LargeFileBufferSize <> second.LargeFileBufferSize Then
                Return False
            ElseIf first.LargeFileHashes.Count <> second.LargeFileHashes.Count Then
                Return False
            End If

            For i As Integer = 0 To first.LargeFileHashes.Count - 1
                If Not CompareBytes(first.LargeFileHashes.Item(i), second.LargeFileHashes.Item(i)) Then
                    Return False
                End If
            Next
        End If

        Return CompareBytes(first.HashBytes, second.HashBytes)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Me.CheckDisposed()

        If obj Is Nothing Then
            Return False
        End If

        Dim other As KWHash = TryCast(obj, KWHash)

        If other Is Nothing Then
            Return False
        End If

        Return KWHash.Equals(Me, other)
    End Function

    Public Overloads Function Equals(other As KWHash) As Boolean Implements IEquatable(Of KWHash).Equals
        Me.CheckDisposed()
        Return KWHash.Equals(Me, other)
    End Function

    Public Shared Operator =(first As KWHash, second As KWHash) As Boolean
        KWHash.CheckDisposed(first)
        KWHash.CheckDisposed(second)
        Return KWHash.Equals(first, second)
    End Operator

    ''' <summary>
    ''' The negation of Equals, so two Nothing operands give True here.
    ''' </summary>
    Public Shared Operator <>(first As KWHash, second As KWHash) As Boolean
        KWHash.CheckDisposed(first)
        KWHash.CheckDisposed(second)
        Return Not KWHash.Equals(first, second)
    End Operator

    Private Sub CheckDisposed()
        KWHash.CheckDisposed(Me)
    End Sub

    ''' <summary>
    ''' Accepts Nothing so that Equals and the operators can handle missing operands themselves.
    ''' </summary>
    Private Shared Sub CheckDisposed(Obj As KWHash)
        If Obj IsNot Nothing AndAlso Obj.disposedValue Then
            Throw New ObjectDisposedException("KWHash", "This object has been disposed.")
        End If
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' References are cleared only on the first call with disposing True.
        If Not Me.disposedValue Then
            If disposing Then
                Me.InputBytes = Nothing
                Me.InputFilePath = Nothing
                Me.OutputFilePath = Nothing
                Me.HashBytes = Nothing
                Me.LargeFileHashes = Nothing
            End If
        End If
        ' Set even when disposing is False, so the instance is marked unusable either way.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class

''' <summary>
''' Raised for invalid input or state, such as missing bytes, paths or buffer size, or a bad file
''' signature.
''' </summary>
Public Class KWHashException : Inherits System.Exception
    Sub New(message As String)
        MyBase.New(message)

    End Sub
End Class

''' <summary>
''' Raised by the XML event handlers, carrying a message that describes the unexpected content.
''' </summary>
Public Class KWHashXMLSerializerException : Inherits System.Exception
    Sub New(message As String)
        MyBase.New(message)

    End Sub
End Class
