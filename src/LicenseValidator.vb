' Decides the application's license state by rebuilding, for this machine, the keys it will accept
' and comparing them with supplied key strings or values read back from AppHost. GetMachineId
' reads three WMI hardware values, reduces each to a short number and turns them into a cached id
' of up to 12 characters. BuildKey mixes that id with hashes of fixed codes, or of the current UTC
' year and month, into a lettered key. ValidateStoredKey and GetActivationType accept three
' permanent keys, while IsValidDatedKey and IsCurrentPeriodValid accept one key tied to the
' current UTC month. GetLicenseStatus combines both kinds of check into a status string chosen by
' the mode from AppHost._logger.bk().
Imports System.Management

Public NotInheritable Class LicenseValidator
    ''' <summary>
    ''' Both codes are looked up once per instance. They salt the hashes behind the second and third
    ''' permanent keys and both monthly hash inputs.
    ''' </summary>
    Private _codePrimary As String = StringLookup.GetString(-930251018)
    Private _codeSecondary As String = StringLookup.GetString(-930251075)
    ''' <summary>
    ''' Empty means the id has not been computed yet; GetMachineId fills it on first use.
    ''' </summary>
    Private _cachedMachineId As String = String.Empty

    Public Function GetLicenseStatus() As String
        ' Only two of the mode values lead to key checks. Three others return the mode string
        ' itself, and any other mode yields a fixed fallback string.
        Dim mode As String = AppHost._logger.bk()
        If mode = StringLookup.GetString(-930251164) Then
            Dim activationType As String = GetActivationType()

            ' For the three permanent activation types, the monthly key decides.
            ' IsCurrentPeriodValid is tried first, then the key from AppHost._logger.bn(), which
            ' IsValidDatedKey passes on to AppHost._settings.hc when it matches.
            If activationType = StringLookup.GetString(-930251244) Or activationType = StringLookup.GetString(-930251234) Or activationType = StringLookup.GetString(-930251264) Then
                If IsCurrentPeriodValid() Then Return StringLookup.GetString(-930267716)

                If IsValidDatedKey(AppHost._logger.bn()) Then Return StringLookup.GetString(-930267716)

                Return StringLookup.GetString(-930251212)
            Else

                ' When no permanent activation type matches, the key from AppHost._logger.bl() is
                ' tried. The monthly key is still required afterwards, so a correct permanent key
                ' alone returns the same string as a failed monthly check.
                If ValidateStoredKey(AppHost._logger.bl()) Then
                    If IsValidDatedKey(AppHost._logger.bn()) Then Return StringLookup.GetString(-930267716)

                    Return StringLookup.GetString(-930251212)
                Else
                    Return StringLookup.GetString(-930251205)
                End If
            End If
        ElseIf mode = StringLookup.GetString(-930267464) Then
            Return StringLookup.GetString(-930267464)
        ElseIf mode = StringLookup.GetString(-930267453) Then
            Return StringLookup.GetString(-930267453)
        ElseIf mode = StringLookup.GetString(-930251222) Then
            Return StringLookup.GetString(-930251222)
        ElseIf mode = StringLookup.GetString(-930250785) Then
            ' Mirrors the first checked branch, but it has its own success string and takes the
            ' permanent key from AppHost._logger.bm(). Every failure here returns the same string
            ' as one of the pass-through modes.
            Dim activationType As String = GetActivationType()

            If activationType = StringLookup.GetString(-930251244) Or activationType = StringLookup.GetString(-930251234) Or activationType = StringLookup.GetString(-930251264) Then
                If IsCurrentPeriodValid() Then Return StringLookup.GetString(-930267739)

                If IsValidDatedKey(AppHost._logger.bn()) Then Return StringLookup.GetString(-930267739)

                Return StringLookup.GetString(-930267453)
            Else

                If ValidateStoredKey(AppHost._logger.bm()) Then
                    If IsValidDatedKey(AppHost._logger.bn()) Then Return StringLookup.GetString(-930267739)

                    Return StringLookup.GetString(-930267453)
                Else
                    Return StringLookup.GetString(-930267453)
                End If
            End If
        Else
            Return StringLookup.GetString(-930267734)
        End If
    End Function

    ''' <summary>
    ''' Kontrola pozadavku zda pro tento klic je to povoleno
    ''' </summary>
    Public Function ValidateStoredKey(ByVal licenseKey As String) As Boolean
        ' Hashes of the machine id, plain and salted with each code, make the three permanent keys
        ' differ per machine.
        Dim machineHash As String = ChatUtilities.ComputeSha1Hex(GetMachineId())
        Dim primaryHash As String = ChatUtilities.ComputeSha1Hex(GetMachineId() & _codePrimary)
        Dim secondaryHash As String = ChatUtilities.ComputeSha1Hex(GetMachineId() & _codeSecondary)

        ' Each permanent key's third part is the same lookup string that GetActivationType returns
        ' for it. All three keys use the same title lookup and the version text "65".
        Dim firstKey As String = BuildKey(GetMachineId(), machineHash, StringLookup.GetString(-930250801), StringLookup.GetString(-930250778), StringLookup.GetString(-930251244), StringLookup.GetString(-930268128), CStr(65))
        Dim secondKey As String = BuildKey(GetMachineId(), primaryHash, StringLookup.GetString(-930250863), StringLookup.GetString(-930250872), StringLookup.GetString(-930251234), StringLookup.GetString(-930268128), CStr(65))
        Dim thirdKey As String = BuildKey(GetMachineId(), secondaryHash, StringLookup.GetString(-930250847), StringLookup.GetString(-930250926), StringLookup.GetString(-930251264), StringLookup.GetString(-930268128), CStr(65))

        ' A match on any of the three passes the key to AppHost._settings.hd. GetActivationType
        ' compares the parameterless AppHost._settings.hd() against the same three keys.
        If licenseKey = firstKey Then
            AppHost._settings.hd(licenseKey)
            Return True
        ElseIf licenseKey = secondKey Then
            AppHost._settings.hd(licenseKey)
            Return True
        ElseIf licenseKey = thirdKey Then
            AppHost._settings.hd(licenseKey)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Kontrola licencniho klice
    ''' </summary>
    Public Function IsValidDatedKey(ByVal licenseKey As String) As Boolean

        ' The month is not zero-padded, so month 3 contributes "3". The two texts put year and
        ' month in opposite orders and salt them with different codes, and both hashes change when
        ' the UTC month changes.
        Dim periodText As String = _codePrimary & StringLookup.GetString(-930270945) & Date.UtcNow.Year & StringLookup.GetString(-930270945) & Date.UtcNow.Month
        Dim reversedText As String = Date.UtcNow.Month & StringLookup.GetString(-930270945) & Date.UtcNow.Year & StringLookup.GetString(-930270945) & _codeSecondary

        Dim periodHash As String = ChatUtilities.ComputeSha1Hex(periodText)
        Dim reversedHash As String = ChatUtilities.ComputeSha1Hex(reversedText)

        ' Built exactly as in IsCurrentPeriodValid, so both methods expect the same key within the
        ' same UTC month.
        Dim expectedKey As String = BuildKey(GetMachineId(), periodHash, reversedHash, ChatUtilities.ComputeSha1Hex(_codePrimary), ChatUtilities.ComputeSha1Hex(_codeSecondary), StringLookup.GetString(-930268128), CStr(65))
        If licenseKey = expectedKey Then

            ' AppHost._settings.hc is called only when the key matches.
            AppHost._settings.hc(licenseKey)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Kontrola vlastni instalace a licencni klic
    ''' </summary>
    Public Function IsActivated() As Boolean

        ' Both conditions are required: the monthly key for the current UTC month and one of the
        ' three permanent activation types.
        If IsCurrentPeriodValid() Then
            Dim activationType As String = GetActivationType()
            If activationType = StringLookup.GetString(-930251244) Then Return True
            If activationType = StringLookup.GetString(-930251234) Then Return True
            If activationType = StringLookup.GetString(-930251264) Then Return True
            Return False
        Else
            Return False
        End If

    End Function

    Public Function IsCurrentPeriodValid() As Boolean

        ' Recomputed from Date.UtcNow on every call, so a key that matched in one month no longer
        ' matches once the month changes.
        Dim periodText As String = _codePrimary & StringLookup.GetString(-930270945) & Date.UtcNow.Year & StringLookup.GetString(-930270945) & Date.UtcNow.Month
        Dim periodHash As String = ChatUtilities.ComputeSha1Hex(periodText)

        Dim reversedText As String = Date.UtcNow.Month & StringLookup.GetString(-930270945) & Date.UtcNow.Year & StringLookup.GetString(-930270945) & _codeSecondary
        Dim reversedHash As String = ChatUtilities.ComputeSha1Hex(reversedText)

        Dim expectedKey As String = BuildKey(GetMachineId(), periodHash, reversedHash, ChatUtilities.ComputeSha1Hex(_codePrimary), ChatUtilities.ComputeSha1Hex(_codeSecondary), StringLookup.GetString(-930268128), CStr(65))
        If AppHost._settings.hc() = expectedKey Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Kontrola typu licence
    ''' </summary>
    Public Function GetActivationType() As String

        ' Rebuilds the same three keys as ValidateStoredKey and checks them in order. The first
        ' match wins, and anything else returns the -930278265 lookup string.
        Dim machineHash As String = ChatUtilities.ComputeSha1Hex(GetMachineId())
        Dim primaryHash As String = ChatUtilities.ComputeSha1Hex(GetMachineId() & _codePrimary)
        Dim secondaryHash As String = ChatUtilities.ComputeSha1Hex(GetMachineId() & _codeSecondary)

        Dim firstKey As String = BuildKey(GetMachineId(), machineHash, StringLookup.GetString(-930250801), StringLookup.GetString(-930250778), StringLookup.GetString(-930251244), StringLookup.GetString(-930268128), CStr(65))
        Dim secondKey As String = BuildKey(GetMachineId(), primaryHash, StringLookup.GetString(-930250863), StringLookup.GetString(-930250872), StringLookup.GetString(-930251234), StringLookup.GetString(-930268128), CStr(65))
        Dim thirdKey As String = BuildKey(GetMachineId(), secondaryHash, StringLookup.GetString(-930250847), StringLookup.GetString(-930250926), StringLookup.GetString(-930251264), StringLookup.GetString(-930268128), CStr(65))

        If AppHost._settings.hd() = firstKey Then Return StringLookup.GetString(-930251244)

        If AppHost._settings.hd() = secondKey Then Return StringLookup.GetString(-930251234)

        If AppHost._settings.hd() = thirdKey Then Return StringLookup.GetString(-930251264)

        Return StringLookup.GetString(-930278265)
    End Function

    ''' <summary>
    ''' "register" once one of the three editions is stored, else String.Empty.
    ''' </summary>
    Public Function CheckCurrentLicence() As String
        Dim activationType As String = GetActivationType()
        If activationType = StringLookup.GetString(-930251244) Or activationType = StringLookup.GetString(-930251234) Or activationType = StringLookup.GetString(-930251264) Then Return "register"

        Return String.Empty
    End Function

    Public Function GetMachineId() As String

        ' Once computed, the id is reused for the lifetime of this instance, so later hardware
        ' changes are seen only by a new instance.
        If Not _cachedMachineId = String.Empty Then Return _cachedMachineId


        Dim processorText As String = GetPrimaryHardwareId()
        Dim driveText As String = GetDriveSerial()
        Dim secondaryText As String = GetSecondaryHardwareId()

        ' Each value has at most four digits, so the interleaved text has at most 12 characters.
        ' For example, values 6176, 3068 and 468 interleave to "63410676868".
        Dim processorValue As Double = ComputeAscValue(processorText)
        Dim driveValue As Double = ComputeAscValue(driveText)
        Dim secondaryValue As Double = ComputeAscValue(secondaryText)

        Dim joined As String = InterleaveParts(CStr(processorValue), CStr(driveValue), CStr(secondaryValue))
        ' Without separators, the example's first pair "63" halves to 32 and becomes "7". Mid then
        ' keeps at most 12 characters.
        Dim converted As String = ConvertDigitsToLetters(joined, False)


        Dim lines As String = Mid(converted, 1, 12)

        _cachedMachineId = lines

        Return lines

    End Function

    Private Function GetSecondaryHardwareId() As String

        Dim result As String = String.Empty
        Dim searcher As ManagementObjectSearcher


        Try
            ' Only a ManagementException is caught here. It shows the message box and leaves the
            ' result empty, which ComputeAscValue turns into 0.
            searcher = New ManagementObjectSearcher(StringLookup.GetString(-930250942), StringLookup.GetString(-930250893))


            ' When the query returns several objects, the last one's property value is kept; the
            ' other two hardware readers behave the same way.
            For Each item As ManagementObject In searcher.Get()
                result = CStr(item(StringLookup.GetString(-930251003)))
            Next

        Catch ex As ManagementException
            MessageBox.Show(StringLookup.GetString(-930250997) & ex.Message)
        End Try

        Return result

    End Function

    Private Function GetPrimaryHardwareId() As String
        Dim items As ManagementObjectCollection
        Dim searcher As ManagementObjectSearcher

        Dim result As String = String.Empty
        ' The single-argument constructor queries the default WMI scope. The searcher is disposed
        ' after reading, and any exception propagates to GetMachineId.
        searcher = New ManagementObjectSearcher(StringLookup.GetString(-930252607))
        items = searcher.Get()

        For Each item As ManagementObject In items
            result = CStr(item(StringLookup.GetString(-930252563)))
        Next

        searcher.Dispose()
        searcher = Nothing

        Return result
    End Function


    Public Function GetDriveSerial() As String
        ' Uses the same scope lookup as GetSecondaryHardwareId with its own query, but this method
        ' has no exception handling.
        Dim searcher As New ManagementObjectSearcher(StringLookup.GetString(-930250942), StringLookup.GetString(-930252641))

        Dim result As String = String.Empty

        For Each item As ManagementObject In searcher.Get()
            result = CStr(item(StringLookup.GetString(-930252613)))
        Next

        Return result

    End Function

    ''' <summary>
    ''' Vygenerovani licencniho klice
    ''' </summary>
    Public Function BuildKey(ByVal machineId As String, ByVal part1 As String, ByVal part2 As String, ByVal part3 As String, ByVal part4 As String, ByVal title As String, ByVal version As String) As String

        ' An empty title or version falls back to the assembly's title or version string, which
        ' would make the key depend on the assembly.
        If title = String.Empty Then
            title = My.Application.Info.Title
        End If
        If version = String.Empty Then
            version = My.Application.Info.Version.ToString()
        End If

        ' The machine id is not normalized, but the six other parts are. Each becomes a value of
        ' at most four digits from ComputeAscValue.
        Dim idValue As Double = ComputeAscValue(machineId)
        Dim value1 As Double = ComputeAscValue(NormalizeDiacritics(part1))
        Dim value2 As Double = ComputeAscValue(NormalizeDiacritics(part2))
        Dim value3 As Double = ComputeAscValue(NormalizeDiacritics(part3))
        Dim value4 As Double = ComputeAscValue(NormalizeDiacritics(part4))
        Dim value5 As Double = ComputeAscValue(NormalizeDiacritics(title))
        Dim value6 As Double = ComputeAscValue(NormalizeDiacritics(version))

        ' Doubles are multiplied and then concatenated as text; for example, 1234 * 5678 gives
        ' "7006652". InterleaveParts later keeps only the first 9, 8 and 8 characters of the three
        ' parts.
        Dim firstPart As String = value1 * idValue & value3 * value4 & value5 * value6
        Dim secondPart As String = value6 * value1 & idValue * value2 & value3 * value4
        Dim thirdPart As String = idValue * value5 & value4 * value1 & value6 * value2

        Dim joined As String = InterleaveParts(firstPart, secondPart, thirdPart)
        ' With separators, the lettered key is grouped after its 5th, 11th, 17th and 23rd
        ' characters.
        Dim result As String = ConvertDigitsToLetters(joined, True)

        Return result
    End Function

    ''' <summary>
    ''' Vygenerovani ID
    ''' </summary>
    Private Function BuildId(ByVal part1 As String, ByVal part2 As String, ByVal part3 As String, ByVal part4 As String, ByVal title As String, ByVal version As String) As String

        ' Follows the same scheme as BuildKey, but without a machine id and without diacritic
        ' normalization. Its second part uses value5 * value2 where BuildKey uses the machine id.
        If title = String.Empty Then
            title = My.Application.Info.Title
        End If
        If version = String.Empty Then
            version = My.Application.Info.Version.ToString()
        End If

        Dim value1 As Double = ComputeAscValue(part1)
        Dim value2 As Double = ComputeAscValue(part2)
        Dim value3 As Double = ComputeAscValue(part3)
        Dim value4 As Double = ComputeAscValue(part4)
        Dim value5 As Double = ComputeAscValue(title)
        Dim value6 As Double = ComputeAscValue(version)

        Dim firstPart As String = value1 * value2 & value3 * value4 & value5 * value6
        Dim secondPart As String = value6 * value1 & value5 * value2 & value3 * value4
        Dim thirdPart As String = value3 * value5 & value4 * value1 & value6 * value2

        Dim joined As String = InterleaveParts(firstPart, secondPart, thirdPart)
        Dim result As String = ConvertDigitsToLetters(joined, True)

        Return result

    End Function

    ''' <summary>
    ''' Vypocet hodnoty ASC
    ''' </summary>
    Private Function ComputeAscValue(ByVal text As String) As Double
        ' Each character code c contributes c*22 + 18*(c+26) = 40c + 468. So "A" (65) gives 3068
        ' and "AB" gives 3068 + 3108 = 6176. Only the first four characters of the total's text
        ' are kept, so 12345 becomes 1234.
        If text = String.Empty Then Return 0.0

        Dim total As Double = 0.0
        For position = 1 To text.Length
            ' Asc returns the code for the current ANSI code page, so accented characters can
            ' score differently between systems; BuildKey normalizes its parts first.
            Dim code As Integer = Asc(Mid(text, position, 1))
            code = code * 22 + 18 * (code + 26)
            total += code
        Next

        Dim totalText As String = CStr(total)
        totalText = Mid(totalText, 1, 4)

        Return CDbl(totalText)
    End Function

    ''' <summary>
    ''' Konverze 2dt. cisla na pisma
    ''' </summary>
    Private Function ConvertDigitsToLetters(ByVal digitsText As String, ByVal withSeparators As Boolean) As String
        Dim digits As Integer
        Dim letter As String
        If digitsText = String.Empty Then Return String.Empty

        Dim result As String = String.Empty
        For position = 1 To digitsText.Length
            ' The reads overlap: position 1 reads characters 1-2, position 2 reads 2-3, and the
            ' last position reads a single digit. An input of n digits therefore yields up to n
            ' output characters.
            digits = CInt(Mid(digitsText, position, 2))
            ' Halving with midpoint away from zero brings any value into 0..34. For example, 47
            ' becomes 24, and 70 becomes 35 and then 18.
            While digits >= 35
                digits = CInt(Math.Round(digits / 2, 0, MidpointRounding.AwayFromZero))
            End While
            letter = String.Empty
            ' Values 0..25 map to "A".."Z" and 26..34 to the digits "1".."9", so each position
            ' adds exactly one character; for example, 24 gives "Y" and 32 gives "7".
            If digits < 26 Then
                letter = Chr(digits + 65)
            Else
                If digits > 25 Then
                    letter = CStr(digits - 25)
                End If
            End If
            result &= letter
            If withSeparators Then
                ' Separators are appended as the length reaches 5, 11, 17 and 23, and output stops
                ' at 29. Without separators, output stops at 25 characters.
                If result.Length = 5 Then result &= StringLookup.GetString(-930270945)
                If result.Length = 11 Then result &= StringLookup.GetString(-930270945)
                If result.Length = 17 Then result &= StringLookup.GetString(-930270945)
                If result.Length = 23 Then result &= StringLookup.GetString(-930270945)
                If result.Length = 29 Then Exit For
            Else
                If result.Length = 25 Then Exit For
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Spojeni dat
    ''' </summary>
    Private Function InterleaveParts(ByVal first As String, ByVal second As String, ByVal third As String) As String
        ' For full-length parts, the result alternates first, second and third for positions 1 to
        ' 8 and ends with the ninth character of first, 25 characters in all. For example,
        ' "123456789", "abcdefgh" and "ABCDEFGH" give "1aA2bB3cC4dD5eE6fF7gG8hH9". Shorter parts
        ' contribute nothing past their end.
        first = Mid(first, 1, 9)
        second = Mid(second, 1, 8)
        third = Mid(third, 1, 8)
        Dim result As String = String.Empty
        For position = 1 To 9
            result &= Mid(first, position, 1)
            If position <> 9 Then
                result &= Mid(second, position, 1)
                result &= Mid(third, position, 1)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Odstraneni znaku s hacky, carky apod.
    ''' </summary>
    Public Function NormalizeDiacritics(ByVal text As String) As String
        ' Only the listed Czech lowercase and uppercase letters are replaced; other accented
        ' characters pass through unchanged.
        If text = String.Empty Then Return String.Empty
        Dim result As String = text.Replace("ě", "e")
        result = result.Replace("š", "s")
        result = result.Replace("š", "s")
        result = result.Replace("č", "c")
        result = result.Replace("ř", "r")
        result = result.Replace("ž", "z")
        result = result.Replace("ý", "y")
        result = result.Replace("í", "i")
        result = result.Replace("á", "a")
        result = result.Replace("é", "e")
        result = result.Replace("ů", "u")
        result = result.Replace("ú", "u")
        result = result.Replace("ó", "o")
        result = result.Replace("ň", "n")
        result = result.Replace("ď", "d")
        result = result.Replace("ť", "t")
        result = result.Replace("Ě", "E")
        result = result.Replace("Š", "S")
        result = result.Replace("Č", "C")
        result = result.Replace("Ř", "R")
        result = result.Replace("Ž", "Z")
        result = result.Replace("Ý", "Y")
        result = result.Replace("Á", "A")
        result = result.Replace("Í", "I")
        result = result.Replace("Ů", "U")
        result = result.Replace("Ú", "U")
        result = result.Replace("Ň", "N")
        result = result.Replace("Ť", "T")
        result = result.Replace("Ď", "D")
        result = result.Replace("Ó", "O")

        Return result
    End Function
End Class
