' Shared file helpers for the main form: whole-file binary and text reads, writes and appends to
' the file named in frmMAIN.txtFLEi, conversion of picture files into packed row bytes, and
' reshaping of 8320-byte blocks into contiguous data. ReadPIC, WriteBinary and WriteBinary2 read
' through BinRead. DataWrite, WriteBinary and WriteBinary2 write through BinWrite, whose position
' argument chooses between truncating the file and overwriting it in place. Module-wide state
' includes strCCD, the encoding name that TxtRead and StrToByte set to ASCII when empty, and
' strMSG, whose entry 1 is the error text DataWrite shows.
Option Strict Off
Option Explicit On

Module FileUtils
    ''' <summary>
    ''' Growing byte accumulator filled by DataCopy, which reads its Length, so it must already be
    ''' allocated before the first DataCopy call.
    ''' </summary>
    Public WriteBuffer() As Byte
    Public strCCD As String
    ''' <summary>
    ''' Folder of the running assembly, used as the fallback start location for both dialogs.
    ''' </summary>
    Public strPATH As String = System.IO.Path.GetDirectoryName( _
                               System.Reflection.Assembly.GetExecutingAssembly.Location)

    Public strMSG(3) As String

    ''' <summary>
    ''' Appends bytBUF to the file named in txtFLEi. If the file exists, its length becomes the
    ''' write position, so a 100-byte file is extended from offset 100. Otherwise lngPOS stays 0 and
    ''' BinWrite creates the file.
    ''' </summary>
    Public Function DataWrite(ByVal bytBUF() As Byte) As Boolean
        Dim lngPOS As Long
        With My.Forms.frmMAIN.txtFLEi
            If Dir(.Text, FileAttribute.Normal) <> "" Then
                lngPOS = FileLen(.Text)
            End If
            If BinWrite(.Text, bytBUF, lngPOS) Then
                DataWrite = True
            Else
                MessageBox.Show(strMSG(1))
                DataWrite = False
            End If
        End With
    End Function

    Public Sub DataCopy(ByVal bytBUF() As Byte)
        Dim lngLEN As Long = WriteBuffer.Length
        ' ReDim Preserve keeps the existing bytes. With 10 bytes held and 4 added, the new upper
        ' bound is 13 and the copy starts at index 10.
        ReDim Preserve WriteBuffer(lngLEN + bytBUF.Length - 1)
        Array.Copy(bytBUF, 0, WriteBuffer, lngLEN, bytBUF.Length)
    End Sub

    ''' <summary>
    ''' Copies exactly the first four bytes of bytFR into bytTO at intPOS. The caller's array is
    ''' changed directly, so it needs room up to intPOS+3.
    ''' </summary>
    Public Sub ByteCopy(ByVal bytFR() As Byte, ByVal bytTO() As Byte, ByVal intPOS As Integer)
        Dim i As Integer
        For i = 0 To 3
            bytTO(intPOS + i) = bytFR(i)
        Next
    End Sub

    ''' <summary>
    ''' Reads intMAX+1 four-byte rows from offset 62, then inverts and mirrors each 32-bit row and
    ''' stores the rows in reverse order. A missing or unreadable file returns the zero-filled array
    ''' sized for the format.
    ''' </summary>
    Public Function ReadPIC(ByVal strDIR As String, ByVal strFLE As String, _
                            Optional ByVal lngPIC As PicFormat = PicFormat.NORMAL) As Byte()
        Dim intMAX As Integer
        Dim uintVAL As UInteger
        Dim strBUF As String
        Dim strBIT As String
        Dim intPOS As Integer
        Dim bytPIC() As Byte
        Dim bytRET() As Byte
        Dim bytTMP(3) As Byte
        Dim bytVAL As Byte
        Dim bolINV As Boolean
        Dim i As Integer
        Dim j As Integer
        bytPIC = New Byte(0) {}
        strBUF = strDIR & "\" & strFLE
        ' HALF keeps 2 bytes from each of 16 rows (32 bytes), Hud 4 bytes from 5 rows (20), Arrow
        ' 4 from 8 (32), and NORMAL 4 from 32 (128).
        Select Case lngPIC
            Case PicFormat.HALF
                intMAX = 15
                ReDim bytRET(31)
            Case PicFormat.Hud
                intMAX = 4
                ReDim bytRET(19)
            Case PicFormat.Arrow
                intMAX = 7
                ReDim bytRET(31)
            Case Else
                intMAX = 31
                ReDim bytRET(127)
        End Select
        If Dir(strBUF, FileAttribute.Normal) = "" Then
            Return bytRET
        End If
        If BinRead(strBUF, bytPIC) Then
            ' When the four bytes at offset 54 are nonzero, each source byte is inverted before it
            ' is used.
            bolINV = (BitConverter.ToUInt32(bytPIC, 54) <> 0)
            ' Rows are taken from i = intMAX down to 0, so the row stored last in the file is
            ' output first.
            For i = intMAX To 0 Step -1
                strBIT = ""
                For j = 0 To 3
                    bytVAL = bytPIC(62 + i * 4 + j)
                    If bolINV Then
                        bytVAL = Not bytVAL
                    End If
                    strBUF = "00000000" & Convert.ToString(bytVAL, 2)
                    ' Pads and keeps the last eight characters, giving a fixed-width byte, e.g. 5
                    ' becomes 00000101.
                    strBUF = Mid(strBUF, Len(strBUF) - 7)
                    strBIT &= strBUF
                Next
                uintVAL = Convert.ToUInt32(strBIT, 2)
                ' Inverts all 32 bits, so source bits that are set come out clear, and clear bits
                ' come out set.
                uintVAL = Not uintVAL
                strBUF = ""
                strBIT = ""
                For j = 1 To 32
                    strBUF &= "0"
                Next
                ' Convert.ToString has no base-2 overload for UInteger, so the value goes through
                ' CLng. The padding then fixes the width at 32 digits.
                strBUF &= Convert.ToString(CLng(uintVAL), 2)
                strBUF = Mid(strBUF, Len(strBUF) - 31)
                ' Reversing the string mirrors the row, so the last digit moves to the front.
                For j = 32 To 1 Step -1
                    strBIT &= Mid(strBUF, j, 1)
                Next
                ' bytTMP(0) takes the last eight characters of strBIT and bytTMP(3) the first
                ' eight.
                For j = 0 To 3
                    bytTMP(j) = CByte(Convert.ToUInt32(Mid(strBIT, (3 - j) * 8 + 1, 8), 2))
                Next
                ' HALF keeps only bytTMP(0) and bytTMP(1), which come from the last sixteen
                ' characters of the mirrored string.
                If lngPIC = PicFormat.HALF Then
                    bytRET(intPOS) = bytTMP(0)
                    bytRET(intPOS + 1) = bytTMP(1)
                    intPOS += 2
                Else
                    ByteCopy(bytTMP, bytRET, intPOS)
                    intPOS += 4
                End If
            Next
        End If
        Return bytRET
    End Function

    ''' <summary>
    ''' Starts in strFLE's folder, or in strPATH when strFLE is empty. On OK, strFLE receives the
    ''' chosen path and True is returned. Otherwise strFLE is unchanged and the result stays False.
    ''' </summary>
    Public Function FILE_DLG(ByVal bolOPN As Boolean, ByRef strFLE As String) As Boolean
        Dim dlgFLE As FileDialog
        If bolOPN Then
            dlgFLE = New OpenFileDialog
        Else
            dlgFLE = New SaveFileDialog
        End If
        dlgFLE.Title = "File Dialog"
        If strFLE <> "" Then
            dlgFLE.InitialDirectory = GetDIR(strFLE)
        Else
            dlgFLE.InitialDirectory = strPATH
        End If
        If dlgFLE.ShowDialog() = DialogResult.OK Then
            strFLE = dlgFLE.FileName
            FILE_DLG = True
        End If
        dlgFLE.Dispose()
    End Function

    ''' <summary>
    ''' Same pattern as FILE_DLG for folders: on OK, strFLE becomes the selected folder and the
    ''' result is True.
    ''' </summary>
    Public Function DIR_DLG(ByRef strFLE As String) As Boolean
        Dim dlgDIR As New FolderBrowserDialog
        dlgDIR.Description = "Folder Dialog"
        dlgDIR.RootFolder = Environment.SpecialFolder.Desktop
        If strFLE <> "" Then
            dlgDIR.SelectedPath = strFLE
        Else
            dlgDIR.SelectedPath = strPATH
        End If
        If dlgDIR.ShowDialog() = DialogResult.OK Then
            strFLE = dlgDIR.SelectedPath
            DIR_DLG = True
        End If
        dlgDIR.Dispose()
    End Function

    ''' <summary>
    ''' Drops the last backslash-separated part, e.g. C:\data\a.bin gives C:\data. A string with no
    ''' backslash gives an empty string.
    ''' </summary>
    Public Function GetDIR(ByVal strBUF As String) As String
        Dim strARR() As String = Split(strBUF, "\")
        If strARR.Length < 2 Then
            Return ""
        End If
        ReDim Preserve strARR(strARR.Length - 2)
        Return Join(strARR, "\")
    End Function

    ''' <summary>
    ''' Takes the text after the last backslash and removes its last four characters, e.g.
    ''' C:\data\pic.bmp gives pic. A name of four characters or fewer gives an empty string.
    ''' </summary>
    Public Function GetFLE(ByVal strBUF As String) As String
        Dim strARR() As String = Split(strBUF, "\")
        strARR(0) = strARR(strARR.Length - 1)
        Dim intLEN As Integer = Len(strARR(0)) - 4
        If intLEN <= 0 Then
            Return ""
        End If
        Return Mid(strARR(0), 1, intLEN)
    End Function

    ''' <summary>
    ''' Returns False for a missing file or for any read or encoding error, leaving strBUF
    ''' unchanged.
    ''' </summary>
    Public Function TxtRead(ByVal strNAM As String, ByRef strBUF As String) As Boolean
        If Dir(strNAM, FileAttribute.Normal) = "" Then
            Return False
        End If
        If Len(strCCD) = 0 Then
            strCCD = "ASCII"
        End If
        Try
            Dim srTXT As New System.IO.StreamReader(strNAM, System.Text.Encoding.GetEncoding(strCCD))
            strBUF = srTXT.ReadToEnd()
            srTXT.Close()
            TxtRead = True
        Catch ex As Exception
            TxtRead = False
        End Try
    End Function

    ''' <summary>
    ''' Replaces bytBUF with the file's contents, read one byte at a time. A zero-length file gives
    ''' an empty array and True. Any exception gives False.
    ''' </summary>
    Public Function BinRead(ByVal strNAM As String, ByRef bytBUF() As Byte) As Boolean
        Dim fsBIN As System.IO.FileStream = Nothing
        Try
            fsBIN = New System.IO.FileStream(strNAM, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim lngPOS As Long
            Dim lngMAX As Long = fsBIN.Length - 1
            ReDim bytBUF(CInt(lngMAX))
            For lngPOS = 0 To lngMAX
                bytBUF(CInt(lngPOS)) = CByte(fsBIN.ReadByte())
            Next
            fsBIN.Close()
            BinRead = True
        Catch ex As Exception
            If fsBIN IsNot Nothing Then fsBIN.Close()
            BinRead = False
        End Try
    End Function

    ''' <summary>
    ''' BitConverter returns four bytes in the machine's byte order.
    ''' </summary>
    Public Sub IntToByte(ByVal intVAL As UInteger, ByRef bytVAL() As Byte)
        bytVAL = BitConverter.GetBytes(intVAL)
    End Sub

    ''' <summary>
    ''' 2バイトの数字を表す文字列をそのままバイト列に変換して返します
    ''' </summary>
    ''' <param name="strVAL">2バイトの数字を表す文字列</param>
    ''' <param name="bytVAL">変換されたバイト列</param>
    Public Sub StrToByte(ByVal strVAL As String, ByRef bytVAL() As Byte)
        If Len(strCCD) = 0 Then
            strCCD = "ASCII"
        End If
        ' The number of bytes produced depends on the encoding in strCCD.
        bytVAL = System.Text.Encoding.GetEncoding(strCCD).GetBytes(strVAL)
    End Sub

    ''' <summary>
    ''' Reverses the order of each 4-byte group, e.g. 01 02 03 04 becomes 04 03 02 01. The inner
    ''' loop reads four bytes per group, so the length is expected to be a multiple of four.
    ''' </summary>
    Public Sub OrderByte(ByRef bytVAL() As Byte)
        Dim bytTMP(bytVAL.Length - 1) As Byte
        Dim i As Integer
        Dim j As Integer
        For i = 0 To bytVAL.Length - 1 Step 4
            For j = 0 To 3
                bytTMP(i + j) = bytVAL(i + 3 - j)
            Next
        Next
        bytVAL = bytTMP
    End Sub

    ''' <summary>
    ''' Position 0 creates or truncates the file. A positive position opens the existing file and
    ''' overwrites from there, leaving bytes past the written range in place. Any exception, such as
    ''' Open on a missing file, returns False.
    ''' </summary>
    Public Function BinWrite(ByVal strNAM As String, ByVal bytBUF() As Byte, _
                             Optional ByVal lngPOS As Long = 0) As Boolean
        Dim fsBIN As System.IO.FileStream
        Dim fmBIN As System.IO.FileMode
        If lngPOS = 0 Then
            fmBIN = System.IO.FileMode.Create
        Else
            fmBIN = System.IO.FileMode.Open
        End If
        Try
            fsBIN = New System.IO.FileStream(strNAM, fmBIN, System.IO.FileAccess.Write)
            If lngPOS > 0 Then
                fsBIN.Position = lngPOS
            End If
            fsBIN.Write(bytBUF, 0, bytBUF.Length)
            fsBIN.Close()
            BinWrite = True
        Catch ex As Exception
            If fsBIN IsNot Nothing Then fsBIN.Close()
            BinWrite = False
        End Try
    End Function

    ''' <summary>
    ''' Writes the joined data blocks of the txtFLEi file to strFLE in that file's folder. It
    ''' returns without writing if the read fails.
    ''' </summary>
    Public Sub WriteBinary(ByVal strFLE As String)
        Dim i As Integer
        Dim j As Integer
        Dim bytPIC() As Byte = New Byte(0) {}
        Dim bytSRC() As Byte
        Dim strOUT As String
        With My.Forms.frmMAIN.txtFLEi
            strOUT = System.IO.Path.GetDirectoryName(.Text) & "\" & strFLE
            If BinRead(.Text, bytPIC) = False Then Exit Sub
        End With
        ' The input is taken as blocks of 8320 bytes, each a 128-byte header followed by 8192
        ' data bytes. Two blocks (16640 bytes) give 16384 output bytes; a trailing part block is
        ' left out.
        Dim intCNT As Integer = bytPIC.Length \ 8320
        ReDim bytSRC(intCNT * 1024 * 8 - 1)
        For i = 1 To intCNT
            j = (i - 1) * 1024 * 8
            ' Block i's data starts at i*128 + (i-1)*8192; for i = 2 that is 8448, which equals
            ' 8320 + 128.
            Array.Copy(bytPIC, i * 128 _
                + j, bytSRC, j, 1024 * 8)
        Next
        BinWrite(strOUT, bytSRC, 0)
    End Sub

    ''' <summary>
    ''' Like WriteBinary, but the first 128 input bytes are kept at the front and all data is
    ''' shifted by 128, so two blocks give 16512 bytes.
    ''' </summary>
    Public Sub WriteBinary2(ByVal strFLE As String)
        Dim i As Integer
        Dim j As Integer
        Dim bytPIC() As Byte = New Byte(0) {}
        Dim bytSRC() As Byte
        Dim strOUT As String
        With My.Forms.frmMAIN.txtFLEi
            strOUT = System.IO.Path.GetDirectoryName(.Text) & "\" & strFLE
            BinRead(.Text, bytPIC)
        End With
        Dim intCNT As Integer = bytPIC.Length \ 8320
        ReDim bytSRC((intCNT * 1024 * 8 - 1) + 128)
        Array.Copy(bytPIC, 0, bytSRC, 0, 128)
        For i = 1 To intCNT
            j = (i - 1) * 1024 * 8
            Array.Copy(bytPIC, i * 128 _
                + j, bytSRC, j + 128, 1024 * 8)
        Next
        BinWrite(strOUT, bytSRC, 0)
    End Sub

    ''' <summary>
    ''' Selects ReadPIC's row count and output size. NORMAL is the default.
    ''' </summary>
    Public Enum PicFormat As Integer
        NORMAL = 0
        HALF = 1
        Hud = 2
        Arrow = 3
    End Enum

End Module
