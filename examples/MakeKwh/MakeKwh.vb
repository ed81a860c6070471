' KWHash's example: hashes a file, saves its approved hash beside it as <file>.kwh and prints the
' hash as hex.
' Usage: MakeKwh.exe FILE
Module MakeKwh

    Sub Main(ByVal args As String())
        Using hash As New KWHash(args(0))
            hash.GenerateHash()
            hash.SaveToFile()
            Console.WriteLine(hash.ToHexString())
        End Using
    End Sub

End Module
