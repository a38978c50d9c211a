Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports Xunit

' Drives the real form against the controller stand-in on /dev/ttyUSB0; /dev/ttyUSB1 is a port with no controller.
Public Class FirmwareUpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' The port the controller answers on; AnslutVisarPortenOchVersionen expects its version line
    ''' to begin with "Styrenhet 1.0".
    ''' </summary>
    Private Const Port As String = "/dev/ttyUSB0"
    ''' <summary>
    ''' Intel HEX end-of-file record (no data, address 0, type 01, checksum FF), which closes every
    ''' file the tests write.
    ''' </summary>
    Private Const Slut As String = ":00000001FF"
    Private ReadOnly Formular As New FirmwareUpdater
    ''' <summary>
    ''' PerformClick blocks while the form shows a modal dialog, but that dialog's message loop
    ''' still raises this timer's Tick every 100 ms, so Svara can answer it and the click returns.
    ''' </summary>
    Private ReadOnly Svar As New Timer With {.Interval = 100}
    ''' <summary>
    ''' Message box texts collected by Svara, one per line; an empty string means no message box
    ''' appeared.
    ''' </summary>
    Private Meddelanden As String = ""
    ''' <summary>
    ''' Stays Nothing until Oppna sets it, and xUnit makes a new instance per test, so in a test
    ''' that never calls Oppna the file dialog is cancelled.
    ''' </summary>
    Private Fil As String

    Public Sub New()
        AddHandler Svar.Tick, AddressOf Svara
        Svar.Start()
        Formular.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Svar.Dispose()
        Formular.Dispose()
    End Sub

    ' Answers the form's modal dialogs on its own thread: notes and closes a message box, picks Fil in the file dialog or cancels it.
    Private Sub Svara(sender As Object, e As EventArgs)
        For Each d In Application.OpenForms.OfType(Of Form).Where(Function(f) f IsNot Formular).ToList
            ' A dialog whose type has a non-public msgbox_text field counts as a message box; any
            ' other dialog is handled as the file dialog, with its focused control taken as the
            ' file name box.
            Dim meddelande = d.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If meddelande IsNot Nothing Then
                Meddelanden &= meddelande.GetValue(d) & vbLf
                d.Close()
            ElseIf Fil Is Nothing Then
                d.CancelButton.PerformClick()
            Else
                d.ActiveControl.Text = Fil
                d.AcceptButton.PerformClick()
            End If
        Next
    End Sub

    Private Sub Anslut(namn As String)
        ' First throws if the Anslut menu lists no item with this exact text.
        Formular.AnslutToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = namn).PerformClick()
    End Sub

    ' Writes the HEX lines as a *.FW2, encrypted as the form decrypts it, and picks it with Arkiv > Öppna Firmware.
    Private Sub Oppna(ParamArray rader() As String)
        Dim des As New TripleDESCryptoServiceProvider
        ' Key and IV come from the form's own TruncateHash: 24 bytes for the 192-bit TripleDES key
        ' and 8 bytes, one block, from an empty string for the IV.
        Dim hash = GetType(FirmwareUpdater).GetMethod("TruncateHash", BindingFlags.NonPublic Or BindingFlags.Instance)
        des.Key = hash.Invoke(Formular, {"<FIRMWARE_DECRYPTION_KEY>", des.KeySize \ 8})
        des.IV = hash.Invoke(Formular, {"", des.BlockSize \ 8})
        ' Lines are joined with CRLF, and a CRLF also follows the last one.
        Dim hex = System.Text.Encoding.ASCII.GetBytes(String.Join(vbCrLf, rader) & vbCrLf)
        ' Set before the click so the dialog it opens is answered with this path.
        Fil = Path.Combine(Path.GetTempPath, "test.FW2")
        File.WriteAllBytes(Fil, des.CreateEncryptor.TransformFinalBlock(hex, 0, hex.Length))
        Formular.OpenToolStripMenuItem.PerformClick()
    End Sub

    Private Shared Function Rad(adress As Integer, ParamArray data() As Byte) As String
        ' Example: Rad(0, 1, 2) gives 02 00 00 00 01 02, which sums to 5, so the checksum is (256
        ' - 5) Mod 256 = FB and the line is ":020000000102FB"; the outer Mod turns a sum divisible
        ' by 256 into 00, not 100.
        Dim b = New Byte() {data.Length, adress \ 256, adress Mod 256, 0}.Concat(data).ToList
        b.Add((256 - b.Sum(Function(x) CInt(x)) Mod 256) Mod 256)
        Return ":" & String.Concat(b.Select(Function(x) x.ToString("X2")))
    End Function

    <Fact>
    Public Sub StartListarSerieportarna()
        Assert.Contains(Port, Formular.AnslutToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text))
    End Sub

    <Fact>
    Public Sub AnslutVisarPortenOchVersionen()
        Anslut(Port)
        Assert.Equal(Port, Formular.txtbStatus1.Text)
        Assert.StartsWith("Styrenhet 1.0", Formular.txtbFirmwareVer.Text)
    End Sub

    <Fact>
    Public Sub AnslutUtanStyrenhetVisarFel()
        Anslut("/dev/ttyUSB1")
        Assert.Contains("Inget interface funnet!", Meddelanden)
        Assert.Equal("", Formular.txtbStatus1.Text)
    End Sub

    <Fact>
    Public Sub OppnaVisarFilnamnetOchAktiverarProgrammera()
        ' Keeps a second read handle open on the same file, sharing read and write, while it is
        ' written and picked, so opening it must work even though another stream holds it.
        Using annatProgram As New FileStream(Path.Combine(Path.GetTempPath, "test.FW2"), FileMode.OpenOrCreate, FileAccess.Read, FileShare.ReadWrite)
            Oppna(Rad(0, 1, 2), Slut)
        End Using
        Assert.Equal("test.FW2", Formular.txtbFileStatus1.Text)
        Assert.True(Formular.btnUpdate.Enabled)
    End Sub

    <Fact>
    Public Sub AvbrytOppnaAndrarIngenting()
        Formular.OpenToolStripMenuItem.PerformClick()
        Assert.Equal("", Formular.txtbFileStatus1.Text)
        Assert.False(Formular.btnUpdate.Enabled)
    End Sub

    <Fact>
    Public Sub ProgrammeraFlashar()
        Anslut(Port)
        ' Eight bytes, 1 to 8 at addresses 0 to 7, sum to 36, which is what the controller's
        ' version line must report after flashing.
        Oppna(Rad(0, 1, 2, 3, 4), Rad(4, 5, 6, 7, 8), Slut)
        Formular.btnUpdate.PerformClick()
        Assert.Equal("Slutfört! Checksum OK", Formular.txtbTransferStatus.Text)
        Assert.EndsWith("(8 byte, summa 36)", Formular.txtbFirmwareVer.Text)
        Assert.Equal("", Meddelanden)
    End Sub

    <Fact>
    Public Sub ProgrammeraVisarRadenMedFelChecksumma()
        Anslut(Port)
        ' The second line carries data 03 04 at address 2, but its last byte is F0 where the
        ' checksum calls for F5.
        Oppna(Rad(0, 1, 2), ":020002000304F0", Slut)
        Formular.btnUpdate.PerformClick()
        Assert.Contains("Checksum error row: 1", Meddelanden)
    End Sub

    <Fact>
    Public Sub ProgrammeraUtanforFlashVisarFlashfel()
        Anslut(Port)
        ' The type 04 record sets the upper address half to 1, so the data byte lands at 0x10000,
        ' one past the last address of a 65536-byte flash.
        Oppna(":020000040001F9", Rad(0, 1), Slut)
        Formular.btnUpdate.PerformClick()
        Assert.Contains("Flashmemory error", Meddelanden)
        Assert.EndsWith("Checksum ERROR!", Formular.txtbTransferStatus.Text)
    End Sub
End Class
