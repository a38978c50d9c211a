Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO.Ports

Public Class FirmwareUpdater
    ''' <summary>
    ''' Holds the decrypted firmware text. It is re-created by each file load and released after
    ''' each transfer, so a second update needs the file to be loaded again.
    ''' </summary>
    Private HEXbuffer(100000) As Byte
    ''' <summary>
    ''' Reused for two things: after loading it is the number of decrypted bytes copied, and during
    ''' a transfer it is the index of the last row to send.
    ''' </summary>
    Private HEXlen As Long
    Private CheckSumCounter As Integer
    Private CheckSum As Boolean
    Private ACKNOWLEDGE_OK As Byte = &H6
    Private ACKNOWLEDGE_NOK As Byte = &H15
    Private ChkSumLine() As Byte = {&H3B}
    Private LoadProgram() As Byte = {&HFF}
    Private EOL() As Byte = {&HD, &HA}
    ''' <summary>
    ''' Shared by every file load; the key and IV are assigned again before each decryption.
    ''' </summary>
    Private TripleDes As New TripleDESCryptoServiceProvider


    ''' <summary>
    ''' Produces a byte array of a fixed length from a string. The SHA1 hash of the string's UTF-16
    ''' bytes is 20 bytes long, and ReDim Preserve cuts it or pads it with zeros. For the default
    ''' 192-bit TripleDES key, length 24 appends four zero bytes; for the 8-byte IV, only the first
    ''' 8 hash bytes are kept.
    ''' </summary>
    Private Function TruncateHash( _
    ByVal key As String, ByVal length As Integer) As Byte()

        Dim sha1 As New SHA1CryptoServiceProvider

        ' Hash the key. 
        Dim keyBytes() As Byte = _
            System.Text.Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)

        ' Truncate or pad the hash. 
        ReDim Preserve hash(length - 1)
        Return hash
    End Function

    ''' <summary>
    ''' Reads a .FW2 file and decrypts it with TripleDES into HEXbuffer. Any failure shows a message
    ''' and then End stops the whole application.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        Dim fileDialog As New OpenFileDialog
        Dim ReadFirmware As Boolean
        ' Läser in utbytesfirmware i bootloadermodul

        fileDialog.Filter = "Firmware|*.FW2"
        fileDialog.Title = "Välj firmware"
        fileDialog.ShowDialog()
        ReadFirmware = False
        ' A cancelled dialog leaves FileName empty, so nothing is loaded.
        If fileDialog.FileName <> "" Then
            Try
                Dim fo As New BinaryReader(File.Open(fileDialog.FileName, System.IO.FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                Dim fileLen As Integer = CType(fo.BaseStream.Length, Integer)
                Dim f(fileLen) As Byte
                fo.Read(f, 0, fileLen)
                fo.Close()
                btnUpdate.Enabled = True

                txtbFileStatus1.Text = "Fil öppnad"
                Dim key As String = "<FIRMWARE_DECRYPTION_KEY>"
                ' KeySize and BlockSize are in bits; integer division by 8 gives the byte lengths
                ' TruncateHash must return.
                TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
                TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
                Dim memStream As New MemoryStream()

                ' Create a decryption stream to decrypt.
                Dim decStream As New CryptoStream(memStream,
                    TripleDes.CreateDecryptor(),
                    CryptoStreamMode.Write)
                decStream.Write(f, 0, f.Length - 1)
                ' FlushFinalBlock decrypts the last block and strips its padding. A wrong key or
                ' corrupt data throws here, before ReadFirmware is set, so the #1200 message is
                ' shown.
                decStream.FlushFinalBlock()
                ReadFirmware = True

                ' HEXlen is one less than the decrypted length, so Array.Copy leaves out the last
                ' decrypted byte and the rest of HEXbuffer stays zero. Output longer than
                ' HEXbuffer makes Array.Copy throw.
                HEXlen = memStream.ToArray.Length - 1
                ReDim HEXbuffer(100000)
                Array.Copy(memStream.ToArray, HEXbuffer, HEXlen)
                memStream = Nothing
                txtbFileStatus1.Text = fileDialog.SafeFileName
            Catch ex As Exception
                If ReadFirmware Then
                    MessageBox.Show(ex.Message & vbLf & vbLf & "Fel vid läsning av fil (#1100)", "")
                Else
                    MessageBox.Show(ex.Message & vbLf & vbLf & "Felaktig fil (#1200)", "")
                End If

                End
            End Try

        End If


    End Sub

    ''' <summary>
    ''' The port names found at startup become menu items, and the text of the clicked item is later
    ''' used as the port name.
    ''' </summary>
    Private Sub FirmwareUpdater_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim portnam As String

        Me.Text = My.Application.Info.ProductName
        For Each portnam In System.IO.Ports.SerialPort.GetPortNames
            AnslutToolStripMenuItem.DropDownItems.Add(portnam)
        Next

    End Sub

    ''' <summary>
    ''' Tries to reach the device at 115200 baud, then at 614400. Each attempt opens the port, sends
    ''' "V" and expects a CRLF-terminated reply within the 1000 ms read timeout, which is shown as
    ''' the firmware version. A failed attempt closes the port so the next one can reopen it.
    ''' </summary>
    Private Sub AnslutToolStripMenuItem_DropDownItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles AnslutToolStripMenuItem.DropDownItemClicked
        Dim isOpen As Boolean
        isOpen = False
        Try
            SerialPort1.BaudRate = 115200
            SerialPort1.DataBits = 8
            SerialPort1.Parity = Parity.None
            SerialPort1.StopBits = StopBits.One
            SerialPort1.PortName = e.ClickedItem.Text
            SerialPort1.ReadBufferSize = 2
            SerialPort1.WriteBufferSize = 2
            SerialPort1.NewLine = vbCrLf

            SerialPort1.Open()
            SerialPort1.DiscardInBuffer()
            SerialPort1.ReadTimeout = 1000
            SerialPort1.WriteTimeout = 1000
            SerialPort1.Handshake = System.IO.Ports.Handshake.XOnXOff

            Threading.Thread.Sleep(100)
            SerialPort1.Write("V")
            txtbFirmwareVer.Text = SerialPort1.ReadLine
            AnslutToolStripMenuItem.Enabled = False
            OpenToolStripMenuItem.Enabled = True
            txtbStatus1.Text = SerialPort1.PortName
            isOpen = True
        Catch ex As Exception
            SerialPort1.Close()
            isOpen = False
        End Try
        ' The second attempt only runs when the first one failed.
        If isOpen Then Exit Sub

        Try
            SerialPort1.BaudRate = 614400
            SerialPort1.DataBits = 8
            SerialPort1.Parity = Parity.None
            SerialPort1.StopBits = StopBits.One
            SerialPort1.PortName = e.ClickedItem.Text
            SerialPort1.ReadBufferSize = 2
            SerialPort1.WriteBufferSize = 2
            SerialPort1.NewLine = vbCrLf

            SerialPort1.Open()
            SerialPort1.DiscardInBuffer()
            SerialPort1.ReadTimeout = 1000
            SerialPort1.WriteTimeout = 1000
            SerialPort1.Handshake = System.IO.Ports.Handshake.XOnXOff

            Threading.Thread.Sleep(100)
            SerialPort1.Write("V")
            txtbFirmwareVer.Text = SerialPort1.ReadLine
            AnslutToolStripMenuItem.Enabled = False
            OpenToolStripMenuItem.Enabled = True
            txtbStatus1.Text = SerialPort1.PortName
            isOpen = True
        Catch ex As Exception
            SerialPort1.Close()
            isOpen = False
        End Try

        If Not isOpen Then MessageBox.Show("Inget interface funnet!" & vbLf & "Kontrollera valet av serieport.", "")

    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        End
    End Sub

    Private Function ASCIIBytesToString(ByVal bytes() As Byte) As String
        Return (System.Text.Encoding.ASCII.GetString(bytes))
    End Function


    ''' <summary>
    ''' Sends "R", moves the port to 115200 if needed, and sends the LoadProgram byte. It then sends
    ''' the firmware row by row, checking the device's reply after each row, and finally queries the
    ''' version again.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim i As Integer
        Dim j As Integer
        Dim HEXString As String
        Dim r As Byte
        Dim checkVersion As Boolean
        Dim HEXrows() As String
        Dim Hexstringbytes(2000) As Byte

        checkVersion = False

        btnUpdate.Enabled = False
        SerialPort1.DiscardInBuffer()
        SerialPort1.Write("R")
        Threading.Thread.Sleep(500)
        If SerialPort1.BaudRate <> 115200 Then
            SerialPort1.Close()
            SerialPort1.BaudRate = 115200
            SerialPort1.Open()
            SerialPort1.DiscardInBuffer()
        End If
        SerialPort1.Write(LoadProgram, 0, 1)
        CheckSum = True
        SerialPort1.DiscardInBuffer()
        txtbTransferStatus.Text = "Överför flash..."
        ' Drains bytes that arrive after the load command, so they are not added into the first
        ' row's sum.
        While SerialPort1.BytesToRead > 0
            r = SerialPort1.ReadChar
        End While

        Try
            ' Overföring HEX-fil
            HEXString = ASCIIBytesToString(HEXbuffer)

            ' Splits on CR only. HEXlen becomes the segment count minus 2, so the last segment,
            ' including the zero tail of HEXbuffer, is never sent. For example, "a" CR "b" CR
            ' followed by zeros gives 3 segments, HEXlen is 1, and rows 0 and 1 are sent.
            HEXrows = HEXString.Split(Chr(13))
            HEXlen = HEXrows.Length - 2
            pb1.Minimum = 0
            pb1.Maximum = HEXlen
            pb1.Value = 0
            pb1.Visible = True

            ' pb1's maximum equals HEXlen, so setting its value to i stays in range. Me.Update
            ' repaints the form because this loop blocks the UI thread.
            For i = 0 To HEXlen
                HEXString = HEXrows(i)
                pb1.Value = i
                Me.Update()

                For j = 0 To HEXString.Length - 1
                    ' Each character code is lowered by &H14, so code &H50 is sent as &H3C. A code
                    ' below &H14, or a row longer than 2001 characters, throws and ends in the
                    ' Catch block.
                    Hexstringbytes(j) = CByte(AscW(HEXString(j)) - &H14)
                Next
                SerialPort1.Write(Hexstringbytes, 0, HEXString.Length)
                Threading.Thread.Sleep(5)
                ' Writing EOL with a count of 1 sends only its first byte, &HD, and this is done
                ' twice.
                SerialPort1.Write(EOL, 0, 1)
                SerialPort1.Write(EOL, 0, 1)

                Threading.Thread.Sleep(5)
                ' Sums every byte that arrived during the 5 ms wait; bytes arriving later are
                ' summed with the next row's reply.
                CheckSumCounter = 0
                r = 0
                While SerialPort1.BytesToRead > 0
                    r = SerialPort1.ReadChar
                    CheckSumCounter = CheckSumCounter + r
                End While
                If i < HEXlen Then
                    ' Rows before the last pass only with a total of &H54 or &HC. Any other total
                    ' ends the transfer with btnUpdate disabled.
                    If CheckSumCounter = &H54 Or CheckSumCounter = &HC Then
                    Else
                        MessageBox.Show("Checksum error row: " & i.ToString & vbLf & "Återanslut USB-kabel och försök igen!")
                        Exit Sub
                    End If


                Else
                    ' The last row passes with &H69 or ACKNOWLEDGE_OK. Otherwise CheckSum is
                    ' cleared, but the closing CR is still sent.
                    If CheckSumCounter = &H69 Or CheckSumCounter = ACKNOWLEDGE_OK Then
                    Else
                        MessageBox.Show("Flashmemory error." & vbLf & "Återanslut USB-kabel och försök igen!", "")
                        CheckSum = False
                    End If
                End If
            Next

            SerialPort1.Write(EOL, 0, 1)
            txtbTransferStatus.Text = "Slutfört!"
        Catch ex As Exception
            HEXbuffer = Nothing
            MessageBox.Show("Överförningsfel, seriellkommunikation." & vbLf & "Återanslut USB-kabel och försök igen!", "")
            End
            pb1.Visible = False
            btnUpdate.Enabled = True
        End Try

        HEXbuffer = Nothing

        If CheckSum = False Then
            txtbTransferStatus.Text = txtbTransferStatus.Text & " Checksum ERROR!"
            MessageBox.Show("Återanslut USB-kabel och försök igen!", "")
        Else
            txtbTransferStatus.Text = txtbTransferStatus.Text & " Checksum OK"
            ' After a good transfer, it waits one second and asks for the version. A ReadLine
            ' timeout sets checkVersion.
            Threading.Thread.Sleep(1000)
            SerialPort1.DiscardInBuffer()
            SerialPort1.Write("V")
            Threading.Thread.Sleep(100)
            Try
                txtbFirmwareVer.Text = SerialPort1.ReadLine
            Catch ex As Exception
                checkVersion = True
            End Try

            If checkVersion = True Then
                Try
                    SerialPort1.Close()
                    ' Retries the version query at whichever of the two connection rates is not in
                    ' use now.
                    If SerialPort1.BaudRate = 115200 Then
                        SerialPort1.BaudRate = 614400
                    Else
                        SerialPort1.BaudRate = 115200
                    End If
                    SerialPort1.Open()
                    SerialPort1.DiscardInBuffer()

                    Threading.Thread.Sleep(1000)
                    SerialPort1.Write("V")
                    Threading.Thread.Sleep(100)
                    txtbFirmwareVer.Text = SerialPort1.ReadLine
                Catch ex As Exception
                    MessageBox.Show("Inget svar från enheten!" & vbLf & "Återanslut USB-kabel och försök igen.", "")
                End Try
            End If

        End If
        pb1.Visible = False

    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        End
    End Sub


End Class
