''' <summary>
''' Holds three unrelated helpers that share no state: one formats a byte array as space-separated
''' decimal numbers, one tests a single bit of a 64-bit value, and one counts length-prefixed
''' records in a binary file.
''' </summary>
Public Class Misc

    Private Function byteArrayToString(ByVal b() As Byte) As String
        ' A space follows every byte but the last, so {1, 20, 3} gives "1 20 3", and an empty
        ' array gives "".
        Dim strBuilder As New Text.StringBuilder
        For i As Integer = 0 To b.Length - 1
            If Not (i = b.Length - 1) Then
                strBuilder.Append(CStr(b(i)) & " ")
            Else
                strBuilder.Append(b(i))
            End If
        Next
        Return strBuilder.ToString
    End Function

    Public Function CheckBit(ByVal InputValue As Int64, ByVal Position As Integer) As Boolean 'Assume maximum input value is 16bit Integer, i.e 32768, which mean Position cant be more than 31
        Dim bReturn As Boolean = False

        ' Any position above 31 matches neither branch and returns False.
        If Position = 31 Then
            If (InputValue And &H80000000L) = &H80000000L Then
                bReturn = True
            End If

        ElseIf Position < 31 Then
            ' For example, InputValue 5 and Position 2 gives 5 And 4 = 4, which equals 2 ^ 2, so
            ' the result is True.
            If (InputValue And CLng(2 ^ Position)) = (2 ^ Position) Then
                bReturn = True
            End If
        End If

        Return bReturn

    End Function


    Private Function CountRows(ByVal strFilePath As String) As Int64
        Dim fso As New System.IO.FileStream(strFilePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Dim fbr As New System.IO.BinaryReader(fso)

        Dim CurrentPosition As Int64 = 0
        Dim FileLength As Int64 = fso.Length

        ' Skips an 8-byte header before the first length field.
        fso.Seek(8, IO.SeekOrigin.Current)

        ' The loop ends only when ReadInt32 throws past the end of the file, and the count reached
        ' so far is returned.
        Try

            Do
                Dim NextRecLength As Integer = fbr.ReadInt32
                ' Each record is a 4-byte length followed by 2 + length + 7 more bytes, so a
                ' length of 10 skips 19 bytes.
                Dim NextPos As Int64 = 2 + NextRecLength + 7
                fso.Seek(NextPos, IO.SeekOrigin.Current)
                CurrentPosition += 1
            Loop

        Catch ex As Exception
            '(Catch If CurrentPosition > FileLength)
            'Do Nothing
        End Try

        fbr.Close()
        fso.Close()

        Return CurrentPosition

    End Function

End Class
