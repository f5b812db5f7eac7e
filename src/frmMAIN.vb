''' <summary>
''' Reads set.ini from the program folder when the form loads, applies its font to the controls,
''' passes three numeric limits to objIWAD, stores four messages and sets control captions from the
''' remaining rows. The Load handler reads the file at most twice: the first row's value goes into
''' strCCD (initially "Shift_JIS"), and when it differs the file is read again. The folder and file
''' buttons fill the text boxes through dialog helpers, and OK calls objIWAD.Make.
''' </summary>
Public Class frmMAIN
    Private objIWAD As New clsIWAD
    ''' <summary>
    ''' Each value is a row index in set.ini, so the rows must appear in this order; rows from
    ''' OBJTEXT onward are all control captions.
    ''' </summary>
    Private Enum IniField As Integer
        CHAR_CODE
        CHAR_FONT
        CHAR_SIZE
        CHAR_SET
        MAX_BLOCK
        MAX_COLUMN
        MAP_SIZE
        MESSAGE1
        MESSAGE2
        MESSAGE3
        MESSAGE4
        OBJTEXT
    End Enum

    ''' <summary>
    ''' Takes the first four bytes as a UInt32 in the machine's byte order and throws if the array
    ''' holds fewer than four.
    ''' </summary>
    Private Overloads Sub ByteToInt(ByVal bytVAL() As Byte, ByRef intVAL As UInteger)
        intVAL = BitConverter.ToUInt32(bytVAL, 0)
    End Sub

    Private Sub btnDIRi_Click(sender As System.Object, e As System.EventArgs) Handles btnDIRi.Click
        Dim strDIR As String = ""
        Dim objTXT() As TextBox = {txtDIRi, txtFLEi}
        If objTXT(0).Text <> "" Then
            strDIR = objTXT(0).Text
        Else
            strDIR = strPATH
        End If
        If DIR_DLG(strDIR) Then
            objTXT(0).Text = strDIR
            ' A default output name is filled in only while the file box is empty, so an existing
            ' choice is kept.
            If objTXT(1).Text = "" Then objTXT(1).Text = strDIR & "\newdata.mc"
        End If
    End Sub

    Private Sub btnFLEi_Click(sender As System.Object, e As System.EventArgs) Handles btnFLEi.Click
        Dim strFLE As String = ""
        With txtFLEi
            If .Text <> "" Then
                strFLE = .Text
            Else
                strFLE = strPATH
            End If
            If FILE_DLG(False, strFLE) Then .Text = strFLE
        End With
    End Sub

    Private Sub btnNGi_Click(sender As System.Object, e As System.EventArgs) Handles btnNGi.Click
        Me.Close()
    End Sub
    Private Sub btnOKi_Click(sender As System.Object, e As System.EventArgs) Handles btnOKi.Click
        Dim bolRET As Boolean
        Me.Cursor = Cursors.WaitCursor
        bolRET = objIWAD.Make
        Me.Cursor = Cursors.Default
        ' The fourth message is shown only when Make returns True.
        If bolRET Then MessageBox.Show(strMSG(3))
    End Sub
    Private Sub frmMAIN_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim strSET As String = ""
        Dim strROW() As String
        Dim strCOL() As String
        Dim strINI As String

        strCCD = "Shift_JIS"
        strMSG(0) = "Not Found"
        strMSG(2) = "Read Error"

        strINI = strPATH & "\set.ini"
        If Dir(strINI, FileAttribute.Normal) = "" Then
            MessageBox.Show(strINI & " " & strMSG(0))
            End
        End If

        ' If the first row reads "Shift_JIS", the first pass exits; if it reads "UTF-8", strCCD
        ' changes and the file is read once more, and the loop stops after that pass either way.
        For intLOOP As Integer = 0 To 1
            If Not TxtRead(strINI, strSET) Then
                MessageBox.Show(strINI & " " & strMSG(2))
                End
            End If

            strROW = Split(strSET, vbCrLf)
            strCOL = Split(strROW(0), "=")
            If strCCD = Trim(strCOL(1)) Then Exit For
            strCCD = Trim(strCOL(1))
        Next

        ' The added line break makes the split end with an empty element, which the caption loop
        ' skips; without it the real last row would be lost.
        If Not strSET.EndsWith(vbCrLf) Then strSET &= vbCrLf
        strROW = Split(strSET, vbCrLf)
        SET_FONT(COL_VALUE(strROW, IniField.CHAR_FONT), Val(COL_VALUE(strROW, IniField.CHAR_SIZE)), Val(COL_VALUE(strROW, IniField.CHAR_SET)))
        objIWAD.BMAX = Val(COL_VALUE(strROW, IniField.MAX_BLOCK))
        objIWAD.MCOL = Val(COL_VALUE(strROW, IniField.MAX_COLUMN))
        objIWAD.SMAP = Val(COL_VALUE(strROW, IniField.MAP_SIZE))
        strMSG(0) = COL_VALUE(strROW, IniField.MESSAGE1)
        strMSG(1) = COL_VALUE(strROW, IniField.MESSAGE2)
        strMSG(2) = COL_VALUE(strROW, IniField.MESSAGE3)
        strMSG(3) = COL_VALUE(strROW, IniField.MESSAGE4)

        ' The last element of the split, the empty text after the final line break, is skipped.
        For intLOOP As Integer = IniField.OBJTEXT To UBound(strROW) - 1
            SET_OBJTEXT(strROW(intLOOP))
        Next
    End Sub

    Private Sub SET_FONT(ByVal strFNT As String, ByVal sinSIZ As Single, ByVal bytSET As Byte)
        Dim objCTRL() As Control = GetCTRLS(Me)

        For Each OBJ As Control In objCTRL
            ' Buttons keep their own font.
            If LCase(TypeName(OBJ)) <> "button" Then OBJ.Font = New Font(strFNT, sinSIZ, FontStyle.Regular, GraphicsUnit.Point, bytSET)
        Next
    End Sub
    ''' <summary>
    ''' Walks the tree depth-first, adding each control before its children.
    ''' </summary>
    Private Function GetCTRLS(ByVal objTOP As Control) As Control()
        Dim objLIST As New ArrayList()
        For Each Ctrl As Control In objTOP.Controls
            objLIST.Add(Ctrl)
            objLIST.AddRange(GetCTRLS(Ctrl))
        Next
        Return DirectCast(objLIST.ToArray(GetType(Control)), Control())
    End Function
    Private Function COL_VALUE(ByVal strROW() As String, ByVal intINI As IniField) As String
        Dim strCOL() As String = Split(strROW(intINI), "=")
        ' Returns the text between the first and second "=", untrimmed; a row without "=" throws.
        Return strCOL(1)
    End Function

    Private Sub SET_OBJTEXT(ByVal strROW As String)
        ' Find returns an empty array for an unknown key, so the indexing below throws.
        Dim strCOL() As String = Split(strROW, "=")
        ' The key must match a control's Name, searched at any depth, such as "txtFQ".
        Me.Controls.Find(Trim(strCOL(0)), True)(0).Text = Trim(strCOL(1))
    End Sub
End Class
