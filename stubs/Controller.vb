' Stand-in for the robot controller, a device: it answers on its end of the
' pseudo-terminal pair that stubs/start links to the program's serial port.
' Arguments: its end of the pair, the version line, the flash size in bytes.
Imports System.IO
Imports System.Text

Module Controller
    Const ACK As Byte = &H6, NAK As Byte = &H15
    Private port As FileStream

    Sub Main(args As String())
        Dim input As New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
        port = New FileStream(args(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
        Dim version As String = If(args.Length > 1, args(1), "Styrenhet 1.0")
        Dim flashSize As Integer = If(args.Length > 2, CInt(args(2)), 65536)
        Dim versionLine As String = version
        Dim bootloader, loading As Boolean
        Dim kept As New Dictionary(Of Integer, Byte)
        Dim base As Integer
        Dim line As New StringBuilder

        Do
            Dim b As Integer = input.ReadByte()
            If b < 0 Then Exit Do
            If loading AndAlso b = &HD Then
                If line.Length = 0 Then Continue Do
                Dim r As Byte() = Record(line.ToString)
                Dim text As String = line.ToString & " -> "
                line.Clear()
                If r Is Nothing Then
                    Send(text & "NAK", NAK, NAK)
                    loading = False
                ElseIf r(3) = 1 Then
                    If kept.Keys.All(Function(a) a < flashSize) Then
                        versionLine = version & " (" & kept.Count & " byte, summa " & kept.Values.Sum(Function(v) CInt(v)) & ")"
                        Send(text & "ACK, flashad", ACK)
                    Else
                        Send(text & "NAK, utanför flash", NAK)
                    End If
                    loading = False
                    bootloader = False
                Else
                    If r(3) = 0 Then
                        For i = 0 To r(0) - 1
                            kept(base + r(1) * 256 + r(2) + i) = r(4 + i)
                        Next
                    ElseIf r(3) = 4 Then
                        base = (r(4) * 256 + r(5)) << 16
                    End If
                    Send(text & "ACK", ACK, ACK)
                End If
            ElseIf loading Then
                If b <> &HF6 Then line.Append(ChrW((b + &H14) And &HFF))
            ElseIf b = &HFF And bootloader Then
                loading = True
                kept.Clear()
                base = 0
            ElseIf b = AscW("R") Then
                bootloader = True
                Send("R -> bootloader")
            ElseIf b = AscW("V") Then
                Send("V -> " & versionLine, Encoding.ASCII.GetBytes(versionLine & vbCrLf))
            End If
        Loop
    End Sub

    Private Sub Send(text As String, ParamArray bytes() As Byte)
        port.Write(bytes, 0, bytes.Length)
        port.Flush()
        Console.WriteLine(text)
    End Sub

    ' The record's bytes, or Nothing when the line is no Intel HEX record or its checksum fails.
    Private Function Record(text As String) As Byte()
        Try
            Dim r(text.Length \ 2 - 1) As Byte
            For i = 0 To r.Length - 1
                r(i) = Convert.ToByte(text.Substring(1 + 2 * i, 2), 16)
            Next
            If text(0) = ":" AndAlso text.Length Mod 2 = 1 AndAlso r(0) = r.Length - 5 AndAlso r.Sum(Function(v) CInt(v)) Mod 256 = 0 Then Return r
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
End Module
