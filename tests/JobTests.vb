Imports System.IO
Imports System.Reflection

''' <summary>
''' One test a job, run through the form's default instance as the program shows it.
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' A fresh random folder under the temp path for each instance, so with xUnit's
    ''' instance-per-test every test reads and writes its own files and a check that the folder is
    ''' empty holds.
    ''' </summary>
    Private ReadOnly strDIR As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        ' Created up front because Bmp and the WriteAllText calls write straight into the folder
        ' and do not create it.
        Directory.CreateDirectory(strDIR)
    End Sub

    ''' <summary>
    ''' All tests share the form's default instance, so each test sets every box it relies on rather
    ''' than trusting what an earlier test left; after the form is disposed, My.Forms hands out a
    ''' new one.
    ''' </summary>
    Private Shared Function Shown() As doom.frmMAIN
        Dim frm As doom.frmMAIN = doom.My.Forms.frmMAIN
        frm.Show()
        Return frm
    End Function

    ''' <summary>
    ''' Runs the action and answers the one window it opens: puts strNAM in the window's editable
    ''' combo box when given, presses the button captioned strBTN and returns the message shown.
    ''' </summary>
    Private Shared Function Answer(ByVal action As Action, ByVal strBTN As String, Optional ByVal strNAM As String = Nothing) As String
        ' Stays Nothing when the window has no msgbox_text field or no window ever opens.
        Dim strTXT As String = Nothing
        Dim tmr As New Timer With {.Interval = 100}
        ' The Windows Forms timer ticks on the UI thread, so it still fires inside the modal loop
        ' that the clicked button starts; until that window is the last open form, a tick returns
        ' and waits for the next one.
        AddHandler tmr.Tick, Sub()
                                 Dim dlg As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                 If TypeOf dlg Is doom.frmMAIN Then Return
                                 ' Stopped before answering so the same window is not answered
                                 ' twice.
                                 tmr.Stop()
                                 Dim fld As FieldInfo = dlg.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                 If fld IsNot Nothing Then strTXT = fld.GetValue(dlg)
                                 ' Only the combo box whose text can be typed into is filled;
                                 ' First throws if the window has none.
                                 If strNAM IsNot Nothing Then dlg.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = strNAM
                                 dlg.Controls.OfType(Of Button)().First(Function(b) b.Text = strBTN).PerformClick()
                             End Sub
        tmr.Start()
        action()
        ' By now the window is closed and action has returned; disposing also stops a timer that
        ' never found a window.
        tmr.Dispose()
        Return strTXT
    End Function

    ''' <summary>
    ''' A 1-bit BMP as ReadPIC reads it: palette entry 0 at offset 54, rows of 4 bytes from 62.
    ''' </summary>
    Private Sub Bmp(ByVal strFLE As String, ByVal uintPAL As UInteger, ByVal bytROW() As Byte)
        ' The upper bound 61 + n gives 62 + n bytes: header bytes 0 to 61 stay zero apart from
        ' palette entry 0, so entry 1 at offset 58 is always 0.
        Dim bytBMP(61 + bytROW.Length) As Byte
        ' For example, &HFFFFFF makes entry 0 white, leaving the zero entry 1 as black.
        BitConverter.GetBytes(uintPAL).CopyTo(bytBMP, 54)
        bytROW.CopyTo(bytBMP, 62)
        File.WriteAllBytes(Path.Combine(strDIR, strFLE), bytBMP)
    End Sub

    ''' <summary>
    ''' Points both the source folder and the save file at the test folder, presses OK, and returns
    ''' the text of the message that follows.
    ''' </summary>
    Private Function Make(ByVal frm As doom.frmMAIN) As String
        frm.txtDIRi.Text = strDIR
        frm.txtFLEi.Text = strDIR & "\newdata.mc"
        Return Answer(Sub() frm.btnOKi.PerformClick(), "OK")
    End Function

    ''' <summary>
    ''' Writes intLEN two-digit upper-case hex bytes joined by commas, e.g. Hex(3, Function(i) i)
    ''' gives "00,01,02".
    ''' </summary>
    Private Shared Function Hex(ByVal intLEN As Integer, ByVal fnBYTE As Func(Of Integer, Integer)) As String
        Return String.Join(",", Enumerable.Range(0, intLEN).Select(Function(i) fnBYTE(i).ToString("X2")))
    End Function

    <Fact>
    Public Sub StartAppliesSetIni()
        Dim frm As doom.frmMAIN = Shown()
        Assert.Equal({"Not Found", "Write Error", "Read Error", "Complete"}, doom.strMSG)
        Assert.Equal(9.0F, frm.Label01.Font.Size)
        Assert.Equal(128, frm.chkKEY1.Font.GdiCharSet)
        Assert.NotEqual(9.0F, frm.btnOKi.Font.Size)

        ' MAP_SIZE 256, then MAX_BLOCK 48 blocks of MAX_COLUMN 256 bytes: block 2F ends where the
        ' warps begin. The package starts 640 bytes into _iwad.mcs.
        File.WriteAllText(Path.Combine(strDIR, "map.txt"), Hex(256, Function(i) i) & vbCrLf)
        ' Counts down from FF to 00, so it can be told apart from the map's upward count.
        File.WriteAllText(Path.Combine(strDIR, "block00.txt"), Hex(256, Function(i) 255 - i))
        File.WriteAllText(Path.Combine(strDIR, "block2F.txt"), Hex(256, Function(i) &H2F))
        File.WriteAllText(Path.Combine(strDIR, "warp.txt"), "7")
        Assert.Equal("Complete", Make(frm))
        Dim bytMCS() As Byte = File.ReadAllBytes(Path.Combine(strDIR, "_iwad.mcs"))
        ' The map lies 85128 bytes into the package, and block 00 follows it directly at 85128 +
        ' 256 = 85384.
        Assert.Equal(Enumerable.Range(0, 256).Select(Function(i) CByte(i)), bytMCS.Skip(640 + 85128).Take(256))
        Assert.Equal(Enumerable.Range(0, 256).Select(Function(i) CByte(255 - i)), bytMCS.Skip(640 + 85384).Take(256))
        ' Blocks 01 to 2E have no file, and all 46 of them come out zero.
        Assert.All(bytMCS.Skip(640 + 85384 + 256).Take(46 * 256), Sub(b) Assert.Equal(0, b))
        Assert.All(bytMCS.Skip(640 + 85384 + 47 * 256).Take(256), Sub(b) Assert.Equal(&H2F, b))
        ' The warp value sits right after block 2F, 48 * 256 bytes past block 00.
        Assert.Equal(7, bytMCS(640 + 85384 + 48 * 256))
    End Sub

    <Fact>
    Public Sub MainFolderButtonFillsBothBoxes()
        Dim frm As doom.frmMAIN = Shown()
        ' An empty box starts the dialog in the exe's folder, which OK chooses.
        frm.txtDIRi.Text = ""
        frm.txtFLEi.Text = ""
        Answer(Sub() frm.btnDIRi.PerformClick(), "OK")
        Assert.Equal(doom.strPATH, frm.txtDIRi.Text)
        Assert.Equal(doom.strPATH & "\newdata.mc", frm.txtFLEi.Text)
    End Sub

    <Fact>
    Public Sub SaveFileButtonFillsTheSaveFileBox()
        Dim frm As doom.frmMAIN = Shown()
        frm.txtFLEi.Text = ""
        ' Types the full path into the dialog's editable combo box and presses Save instead of OK.
        Answer(Sub() frm.btnFLEi.PerformClick(), "Save", Path.Combine(strDIR, "out.mc"))
        Assert.Equal(Path.Combine(strDIR, "out.mc"), frm.txtFLEi.Text)
    End Sub

    <Fact>
    Public Sub OkWritesTheSaveAndTheSingleSave()
        Dim frm As doom.frmMAIN = Shown()
        ' 128 bytes are 32 rows of 4 bytes; offset 124 is the start of the last stored row.
        Dim bytICON(127) As Byte
        bytICON(124) = &H1                              ' the first stored row is the image's last
        Bmp("icon.bmp", 0, bytICON)
        Bmp("menu01.bmp", 0, New Byte(127) {})
        ' A data chunk whose four size bytes are junk, followed by three sample bytes "abc".
        File.WriteAllBytes(Path.Combine(strDIR, "se.wav"), Text.Encoding.ASCII.GetBytes("RIFFxxxxWAVEdata????" & "abc"))
        frm.txtVERNM.Text = "TEST" : frm.txtVER.Text = "7" : frm.txtFQ.Text = "8000"
        frm.txtMAP.Text = "MAP1" : frm.txtMEDI.Text = "3"
        frm.chkKEY1.Checked = True : frm.chkKEY2.Checked = False : frm.chkMAP.Checked = True
        Assert.Equal("Complete", Make(frm))

        Dim bytMC() As Byte = File.ReadAllBytes(Path.Combine(strDIR, "newdata.mc"))
        Dim bytWAD() As Byte = File.ReadAllBytes(Path.Combine(doom.strPATH, "wad.dat"))
        ' Twelve blocks of 8320 bytes each.
        Assert.Equal(12 * 8320, bytMC.Length)
        Assert.Equal(bytWAD.Take(384), bytMC.Take(384))
        Assert.Equal(&H7F, bytMC(384))
        Assert.All(bytMC.Skip(385).Take(127), Sub(b) Assert.Equal(&HFF, b))
        ' The comparison takes the whole remainder of wad.dat, so it passes only if wad.dat is
        ' exactly 640 bytes long.
        Assert.Equal(bytWAD.Skip(512), bytMC.Skip(512).Take(128))
        Assert.Equal({AscW("R"), 0, 4, AscW("V")}, {bytMC(8320), bytMC(8320 + 1), bytMC(8320 + 8), bytMC(8320 + 127)})
        Assert.Equal({AscW("S"), 255, 255, AscW("S")}, {bytMC(11 * 8320), bytMC(11 * 8320 + 8), bytMC(11 * 8320 + 9), bytMC(11 * 8320 + 127)})

        Dim bytMCS() As Byte = File.ReadAllBytes(Path.Combine(strDIR, "_iwad.mcs"))
        ' 128 + 12 * 8192 = 98432: only the first block keeps its 128-byte header, and every later
        ' block contributes just its 8192 data bytes.
        Assert.Equal(128 + 12 * 8192, bytMCS.Length)
        Assert.Equal(bytMC.Take(8320), bytMCS.Take(8320))
        ' Block 1's data begins 128 bytes into its .mc block but directly after block 0 in the
        ' .mcs.
        Assert.Equal(bytMC.Skip(8320 + 128).Take(8192), bytMCS.Skip(8320).Take(8192))
        Assert.Equal("TEST", Text.Encoding.ASCII.GetString(bytMCS, 640, 4))
        Assert.Equal(7, BitConverter.ToInt32(bytMCS, 644))
        ' At 1212 the stored sound size is 3, the length of "abc" and not the junk size field.
        Assert.Equal({8000, 3}, {BitConverter.ToInt32(bytMCS, 640 + 1208), BitConverter.ToInt32(bytMCS, 640 + 1212)})
        Assert.Equal("abc", Text.Encoding.ASCII.GetString(bytMCS, 640 + 1216, 3))
        Assert.All(bytMCS.Skip(640 + 6016).Take(128), Sub(b) Assert.Equal(&HFF, b))
        Assert.Equal("MAP1    ", Text.Encoding.ASCII.GetString(bytMCS, 640 + 84352, 8))
        ' These four bytes match txtMEDI's 3 and the three check boxes in the order they were set.
        Assert.Equal({3, 1, 0, 1}, bytMCS.Skip(640 + 97740).Take(4).Select(Function(b) CInt(b)))

        ' Sound past 4800 bytes is cut off, and its stored size with it.
        File.WriteAllBytes(Path.Combine(strDIR, "se.wav"), Text.Encoding.ASCII.GetBytes("data????" & New String("a"c, 5000)))
        ' This file starts straight at the data tag with no RIFF header, and the build still
        ' succeeds.
        Assert.Equal("Complete", Make(frm))
        Assert.Equal(4800, BitConverter.ToInt32(File.ReadAllBytes(Path.Combine(strDIR, "_iwad.mcs")), 640 + 1212))
    End Sub

    <Fact>
    Public Sub SingleSaveTakesWholeBlocksAndNeedsItsInput()
        Dim frm As doom.frmMAIN = Shown()
        frm.txtFLEi.Text = Path.Combine(strDIR, "in.mc")
        ' The input file does not exist yet, so no output is written.
        doom.WriteBinary("out.bin")
        Assert.False(File.Exists(Path.Combine(strDIR, "out.bin")))

        ' A trailing part block, here half a block, is left out.
        File.WriteAllBytes(frm.txtFLEi.Text, New Byte(8320 + 4160 - 1) {})
        ' 12480 bytes are one whole block plus half of one; only the whole block is used.
        doom.WriteBinary("out.bin")
        doom.WriteBinary2("out.mcs")
        ' 8192 for .bin (block header dropped) and 128 + 8192 for .mcs (header kept).
        Assert.Equal(8192, New FileInfo(Path.Combine(strDIR, "out.bin")).Length)
        Assert.Equal(128 + 8192, New FileInfo(Path.Combine(strDIR, "out.mcs")).Length)
    End Sub

    <Fact>
    Public Sub OkWritesNothingForAMissingFolder()
        Dim frm As doom.frmMAIN = Shown()
        frm.txtDIRi.Text = Path.Combine(strDIR, "none")
        frm.txtFLEi.Text = strDIR & "\newdata.mc"
        ' A missing source folder gives Read Error.
        Assert.Equal("Read Error", Answer(Sub() frm.btnOKi.PerformClick(), "OK"))
        frm.txtDIRi.Text = strDIR
        frm.txtFLEi.Text = Path.Combine(strDIR, "none") & "\newdata.mc"
        ' A missing folder for the save file gives Write Error.
        Assert.Equal("Write Error", Answer(Sub() frm.btnOKi.PerformClick(), "OK"))
        ' Neither failed run leaves anything behind in the folder.
        Assert.Empty(Directory.GetFileSystemEntries(strDIR))
    End Sub

    <Fact>
    Public Sub CloseClosesTheForm()
        Dim frm As doom.frmMAIN = Shown()
        frm.btnNGi.PerformClick()
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub ReadPicGivesBlackAsSetBitsWhicheverPaletteComesFirst()
        ' Row 0 is stored last. Black pixels are 0 under a black-first palette, 1 under a white one.
        Dim bytBLK(127) As Byte, bytWHT(127) As Byte
        For i As Integer = 0 To 127
            bytBLK(i) = &HFF
        Next
        ' Both files mark the same pixel, bit 0 of the first byte of the top row (stored last):
        ' the single clear bit under black-first and the single set bit under white-first.
        bytBLK(124) = &HFE : bytWHT(124) = &H1
        Bmp("black.bmp", 0, bytBLK)
        ' With entry 0 white, set bits index the zero entry 1, which is black.
        Bmp("white.bmp", &HFFFFFFUI, bytWHT)
        Dim bytEXP(127) As Byte
        bytEXP(0) = &H80                                ' the left pixel is the lowest bit
        ' Output is 4 bytes for each of the 32 rows, top row first, and pixel 7 of the top row
        ' comes out as &H80 in byte 0.
        Assert.Equal(bytEXP, doom.ReadPIC(strDIR, "black.bmp", doom.PicFormat.NORMAL))
        Assert.Equal(bytEXP, doom.ReadPIC(strDIR, "white.bmp", doom.PicFormat.NORMAL))
    End Sub

    <Fact>
    Public Sub ReadPicKeepsTheLeftHalfOfAHalfImageAndZerosForAMissingFile()
        ' White rows but the last, whose left pixel and right half are black.
        Dim bytROW(63) As Byte
        For i As Integer = 4 To 63
            bytROW(i) = &HFF
        Next
        ' Bytes 0 to 3 are the first stored row, which is the image's bottom row: 7F clears its
        ' leftmost pixel, and the zero bytes 2 and 3 make the right half black.
        bytROW(0) = &H7F : bytROW(1) = &HFF
        Bmp("half.bmp", 0, bytROW)
        Dim bytEXP(31) As Byte
        ' HALF keeps 2 bytes for each of the 16 rows, so the bottom row lands in bytes 30 and 31;
        ' the left pixel gives &H01, and the black right half is dropped.
        bytEXP(30) = &H1
        Assert.Equal(bytEXP, doom.ReadPIC(strDIR, "half.bmp", doom.PicFormat.HALF))
        ' A missing file gives an all-zero result of the format's size, 20 bytes for Hud.
        Assert.Equal(New Byte(19) {}, doom.ReadPIC(strDIR, "none.bmp", doom.PicFormat.Hud))
    End Sub
End Class
