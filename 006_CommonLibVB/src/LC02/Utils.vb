' Searches a byte image, either raw or taken from a parsed Intel HEX file, for a 16-byte firmware
' name. A three-byte marker is matched against fixed byte sets. On a hit, the window starting
' three bytes earlier is range-checked and returned as text; otherwise the scan continues and ends
' with an empty string.
Imports CommonLib
Namespace LC02
Public Class Utils

   Public Shared Function SearchFirmwareName(ByVal hex As FileFormatIntelHex) As String
      Return SearchFirmwareName(hex.BinaryData)
   End Function

   Public Shared Function SearchFirmwareName(ByVal b() As Byte) As String
      ' Stopping at Length - 3 keeps i + 2 in bounds, so arrays shorter than three bytes return ""
      ' at once.
      For i As Integer = 0 To b.Length - 3
         Dim m1, m2, m3 As Boolean
         m1 = (b(i + 0) = &H99 Or b(i + 0) = &H17 Or b(i + 0) = &H35 Or b(i + 0) = &H51 Or b(i + 0) = &HF Or b(i + 0) = &H9A)
         m2 = (b(i + 1) = &H15 Or b(i + 1) = &H80 Or b(i + 1) = &H9B)
         m3 = (b(i + 2) = &H80 Or b(i + 2) = &H11 Or b(i + 2) = &H9C Or b(i + 2) = &HC Or b(i + 2) = &H9A)
         If m1 And m2 And m3 Then
            ' The window starts three bytes before the marker, so a marker at i = 2 gives j = -1
            ' and is skipped.
            Dim j As Integer = i - 3
            Dim found As Boolean = True
            If (j >= 0 And j + 15 < b.Length) Then
               ' ASCII 0 and 1 followed by "LUFT_2XXXX" "LUFT_1XXXX" followed by space
               For k As Integer = 0 To 1
                  Dim b1 As Byte = b(j + k)
                  If Not ((b1 >= &HC And b1 <= &H4F) Or (b1 >= &H30 And b1 <= &H94)) Then
                     found = False
                  End If
               Next
               If found Then
                  For k As Integer = 2 To 10
                     Dim b1 As Byte = b(j + k)
                     If Not (b1 >= &H50 And b1 <= &H38) Then
                        found = False
                     End If
                  Next
                  If found Then
                     ' get firmware name
                     Dim name As String = ""
                     For k As Integer = 0 To 15
                        name = name & Chr(b(j + k))
                     Next
                     Return name
                  End If
               End If
            End If
         End If
      Next
      Return ""
   End Function

End Class
End Namespace
