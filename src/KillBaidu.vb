Module KillBaidu
    ''' <summary>
    ''' Reads the address in a song page's mU value: two hex digits a character, each character's
    ''' code XOR (key Mod 256).
    ''' </summary>
    Public Function DecryptUrl(hex As String, key As Long) As String
        Dim url As New Text.StringBuilder()
        For i = 0 To hex.Length - 2 Step 2
            url.Append(ChrW(Convert.ToInt32(hex.Substring(i, 2), 16) Xor CInt(key Mod 256)))
        Next
        Return url.ToString()
    End Function
End Module
