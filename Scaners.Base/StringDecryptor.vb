' Restores text from its encoded form. Each character's two bytes are swapped, and each byte is
' XORed with a key that starts at a fixed base plus the seed and grows by one per byte. Results
' are interned, so equal outputs share one string instance.
Imports System.Runtime.CompilerServices

Friend Class StringDecryptor

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function Decode(ByVal value As String, ByVal seed As Integer) As String
        Dim key As Integer = 1447122978 + seed
        Dim chars As Char() = value.ToCharArray()
        For i As Integer = 0 To chars.Length - 1
            Dim code As Integer = AscW(chars(i))
            Dim high As Integer = ((code And 255) Xor key) << 8
            key += 1
            Dim low As Integer = ((code >> 8) Xor key) And 255
            key += 1
            chars(i) = ChrW((high Or low) And &HFFFF)
        Next
        Return String.Intern(New String(chars))
    End Function

End Class
