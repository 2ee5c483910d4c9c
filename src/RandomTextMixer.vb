''' <summary>
''' Builds a string of a set length, one character per position, from two source strings. Callers
''' must set both sources and the repeat count through the setters before calling Generate. For each
''' position, Generate takes a value in [0, 1), either drawn from NextRandomSingle or derived from
''' the difficulty. That value picks the source, the index and the letter case. A repeat count of
''' zero or less returns an empty string.
''' </summary>
Public NotInheritable Class RandomTextMixer
    Private strFirstSource As String
    Private strSecondSource As String
    Private intRepeatCount As Integer
    Private chrFirst As Char()
    Private chrSecond As Char()

    Protected Friend Sub SetFirstSource(ByVal value As String)
        Me.strFirstSource = value
    End Sub

    Protected Friend Sub SetSecondSource(ByVal value As String)
        Me.strSecondSource = value
    End Sub

    Protected Friend Sub SetRepeatCount(ByVal value As Integer)
        Me.intRepeatCount = value
    End Sub

    Public Function Generate(ByVal dblDifficulty As Single) As String
        Dim sString As New System.Text.StringBuilder()

        Me.chrFirst = Me.strFirstSource.ToCharArray()
        Me.chrSecond = Me.strSecondSource.ToCharArray()
        For i As Integer = 1 To intRepeatCount
            Dim dblSingle As Single = NextRandomSingle()
            Dim next16 As Int16 = -1
            ' A nonzero difficulty replaces the random value with difficulty * i / 6, so the
            ' output repeats between calls. Difficulty 3 at i = 1 gives 0.5; a value above 1 reads as
            ' 0.[its digits]. A negative index draws a random value instead.
            If Not dblDifficulty = 0 Then
                dblSingle = dblDifficulty * i / 3 / 2
                If dblSingle > 1 Then
                    Dim separator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
                    ' Difficulty 5 at i = 3 gives 2.5, which becomes "0.25". If parsing fails,
                    ' TryParse sets the value to 0.
                    Dim strSingle As String = "0" & separator & CStr(dblSingle).Replace(separator, String.Empty)
                    Single.TryParse(strSingle, dblSingle)
                End If
            End If
            ' CInt rounds halves to even. At 0.5, CInt(55.5) = 56 is even, so the first source is
            ' used. With "abcde" (upper bound 4) the index is 2, and CInt(2 * 0.5 * 99) = 99 is
            ' odd, so "C" is appended.
            If CInt(dblSingle * 111) Mod 2 = 0 Then
                While next16 < 0
                    ' Convert.ToInt16 rounds to nearest, so indices span 0 to the upper bound, and
                    ' the two end indices are half as likely as the others.
                    next16 = Convert.ToInt16(Me.chrFirst.GetUpperBound(0) * dblSingle)
                    If next16 < 0 Then dblSingle = NextRandomSingle()
                End While
                Dim nextChar As String = CStr(Me.chrFirst(next16))
                If CInt(next16 * dblSingle * 99) Mod 2 <> 0 Then
                    nextChar = Me.chrFirst(next16).ToString
                    nextChar = nextChar.ToUpper
                End If
                sString.Append(nextChar)
            Else
                While next16 < 0
                    next16 = Convert.ToInt16(Me.chrSecond.GetUpperBound(0) * dblSingle)
                    If next16 < 0 Then dblSingle = NextRandomSingle()
                End While
                ' Characters from the second source never get their case changed.
                sString.Append(Me.chrSecond(next16))
            End If

        Next i
        Return sString.ToString()
    End Function

    Private Shared Function NextRandomSingle() As Single
        Dim randomBytes(3) As Byte
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            rng.GetBytes(randomBytes)
        End Using
        ' Keeps the top 24 of the 32 random bits and divides by 2^24, giving steps of 1/16777216
        ' up to just under 1, all exact in a Single.
        Return CSng((BitConverter.ToUInt32(randomBytes, 0) >> 8) / 16777216.0)
    End Function
End Class
