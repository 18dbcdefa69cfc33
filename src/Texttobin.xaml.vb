' Converts a chosen text file into a binary layout and previews that layout as hex in a WPF
' window. Encoding reads the file three times: once to size the progress bar, once to gather the
' text, the per-line lengths, the character total and the UTF-8 byte total into shared fields, and
' once to render the encoded bytes as hex. The save handler rebuilds the same layout as real bytes
' from those fields: a header with the line count, a mode marker and a size, then the text as
' big-endian UTF-16 or UTF-8, then one two-byte length per line. Changing the UTF-8/UTF-16 choice
' re-runs Encoding, so the fields and preview match the mode in force when saving.
Imports System.IO
Imports System.Text
Imports System.Windows

Partial Public Class TexttoBin

    Public Sub New()
        InitializeComponent()
    End Sub

    Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog()
    Dim SaveFileDialog1 As New System.Windows.Forms.SaveFileDialog()
    Private BinReader As BinaryReader
    Private BinReaderclose As Integer = 0
    Private EncodeopenFile As String
    Private Encoderead As String
    Private binwriter As BinaryWriter
    Private Binwriterclose As Integer = 0
    Private txtReader As StreamReader
    Private txtReaderclose As Integer = 0
    Private Characters As String
    Private Strings As String
    ''' <summary>
    ''' Holds all lines joined with no separators; the UTF-16 save writes it char by char, so the
    ''' per-line lengths written after the text are the only record of where each line ends.
    ''' </summary>
    Private Storestring As New StringBuilder
    Private Encodebinarray As New StringBuilder
    ''' <summary>
    ''' Holds one entry per line, each the line's length in chars stored as a string. In both modes
    ''' this is a count of UTF-16 code units, not UTF-8 bytes.
    ''' </summary>
    Private EncodeStrings As New ArrayList
    Private Encodestring As New StringBuilder
    Private EncodeSaveFile As String
    ''' <summary>
    ''' Sum of line lengths in chars, excluding line breaks; it becomes the header size field in
    ''' UTF-16 mode.
    ''' </summary>
    Private TotalCharacters As Integer = 0
    Private SaveEncodeFileclose As Integer = 0
    ''' <summary>
    ''' Sum of UTF-8 byte counts per line, excluding line breaks; it becomes the header size field
    ''' in UTF-8 mode.
    ''' </summary>
    Private BinfileSize As Integer = 0
    Private chekstring As String

    ''' <summary>
    ''' Puts the window back to its starting state: UTF-16 selected, save disabled, boxes and
    ''' counters cleared, progress bar hidden. Setting IsChecked can raise UTF16_Checked, but
    ''' EncodeopenFile is cleared afterwards only if that handler finds an empty path.
    ''' </summary>
    Private Function LoadTab()
        UTF16.IsChecked = True
        LBStatus.Content = "Select Text File for Encoding"
        SaveBinDecode.IsEnabled = False
        EncodeopenFile = ""
        LBTotalChar.Content = ""
        LBTotalString.Content = ""
        INTextBox.Text = ""
        OutBinBox.Text = ""
        EncodeSaveFile = ""
        ' Remove(0, Length) empties a StringBuilder in place, so the same instance can be reused.
        Encodebinarray.Remove(0, Encodebinarray.Length)
        EncodeStrings.Clear()
        TotalCharacters = 0
        Encodestring.Remove(0, Encodestring.Length)
        PBarIn.Visibility = Visibility.Hidden

        Return Nothing
    End Function

    Private Sub OpenTextEncode_Click_1(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OpenTextEncode.Click
        Try
            'This, Lets you select a text File for Conversion
            OpenFileDialog1.Filter = "txt Files|*.txt"
            ' Clearing the name before ShowDialog means a cancelled dialog leaves it empty, which
            ' the check below treats as no selection.
            OpenFileDialog1.FileName = ""
            'Calls the function to show the filedialog
            OpenFileDialog1.ShowDialog()
            ''Checks if user clicked cancel on the dialog
            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then

                LBStatus.Content = "Select Text File for Encoding"

            Else
                'Opens the File Passes the Output Filename
                EncodeopenFile = OpenFileDialog1.FileName
                INTextBox.Text = ""
                OutBinBox.Text = ""
                Encoding(EncodeopenFile)
                ' TrimEnd drops the trailing line break that AppendLine added after the last line.
                INTextBox.Text = Encodestring.ToString.TrimEnd
                OutBinBox.Text = Encodebinarray.ToString()
                SaveBinDecode.IsEnabled = True

            End If

        Catch ex As Exception
            SaveBinDecode.IsEnabled = False
            LBStatus.Content = "Error! Encoding not Supported "
            LBTotalChar.Content = "Error"
            LBTotalString.Content = "Error"
            INTextBox.Text = ""
            OutBinBox.Text = ""
            EncodeSaveFile = ""
            System.Windows.Forms.MessageBox.Show("Error! Current Text Encoding not Supported")
        End Try
    End Sub

    Private Sub SaveBinDecode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveBinDecode.Click

        Try
            SaveFileDialog1.Filter = "Bin Files|*.bin"
            SaveFileDialog1.FileName = ""
            'Calls the function to show the filedialog
            SaveFileDialog1.ShowDialog()
            ''Checks if user clicked cancel on the dialog
            If SaveFileDialog1.FileName = "" Or SaveFileDialog1.FileName = "SaveFileDialog1" Then
                MsgBox("File Name not Selected")
                LBStatus.Content = "File Name not Selected for Saving"

                Return
            Else
                ' FileMode.OpenOrCreate does not truncate. Deleting first keeps bytes from an
                ' older, longer file from surviving past the new content.
                If File.Exists(SaveFileDialog1.FileName) Then
                    File.Delete(SaveFileDialog1.FileName)
                End If

                EncodeSaveFile = SaveFileDialog1.FileName

                ' Marks the writer as open once it exists. Encoding checks this flag to send UTF-16
                ' bytes to the writer instead of the preview, and both error handlers check it to
                ' close the writer.
                binwriter = New BinaryWriter(New FileStream(EncodeSaveFile, FileMode.OpenOrCreate))
                SaveEncodeFileclose = 1

                Dim stringcache As String
                Dim stringcahe As String
                ' Values are stored as two bytes, high first: Hex(300) is "12C", padded to "012C",
                ' written as 01 2C. A value over FFFF makes CUShort throw, so the save fails instead
                ' of writing a wrong value.
                stringcache = Encodemake2byte(Hex(CUShort(EncodeStrings.Count)))
                ' The header starts with two zero bytes, which the preview shows as "0000".
                binwriter.Write(CByte(&H0))
                binwriter.Write(CByte(&H0))
                Dim strang1 As Integer
                Dim strang2 As Integer

                ' Splits the four hex digits into high and low bytes. For example "012C" gives 1
                ' and 44.
                strang1 = Integer.Parse(stringcache.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                strang2 = Integer.Parse(stringcache.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)

                binwriter.Write(Convert.ToByte(strang1))
                binwriter.Write(Convert.ToByte(strang2))
                ' Only UTF-16 output carries the 01 00 marker, so UTF-16 headers are two bytes
                ' longer. For 3 lines and 10 chars the header is 00 00 00 03 01 00 00 00 0A. For 3
                ' lines and 12 UTF-8 bytes it is 00 00 00 03 00 00 0C.
                If UTF16.IsChecked = True Then
                    binwriter.Write(CByte(&H1))
                    binwriter.Write(CByte(&H0))
                End If

                binwriter.Write(CByte(&H0))
                If UTF16.IsChecked = True Then
                    'containing the total amount of characters
                    stringcahe = Encodemake2byte(Hex(CUShort(TotalCharacters)))
                    strang1 = Integer.Parse(stringcahe.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                    strang2 = Integer.Parse(stringcahe.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)

                    binwriter.Write(Convert.ToByte(strang1))
                    binwriter.Write(Convert.ToByte(strang2))

                Else
                    stringcahe = Encodemake2byte(Hex(CUShort(BinfileSize)))
                    strang1 = Integer.Parse(stringcahe.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                    strang2 = Integer.Parse(stringcahe.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)

                    binwriter.Write(Convert.ToByte(strang1))
                    binwriter.Write(Convert.ToByte(strang2))
                End If

                If UTF16.IsChecked = True Then

                    ' The header writer was created without an encoding argument, which does not
                    ' matter because it wrote only bytes. It is reopened in Append mode with
                    ' BigEndianUnicode so each Char is written as two bytes, high byte first,
                    ' after the header.
                    binwriter.Close()
                    binwriter = New BinaryWriter(New FileStream(EncodeSaveFile, FileMode.Append), System.Text.Encoding.BigEndianUnicode)

                    For strc As Integer = 0 To Storestring.Length - 1
                        binwriter.Write(Storestring(strc))
                    Next

                Else
                    Dim c As Char
                    ' This writer uses BinaryWriter's default UTF-8 encoding, so the text bytes
                    ' written here correspond to the per-line UTF-8 counts summed into
                    ' BinfileSize.
                    For Each c In chekstring
                        binwriter.Write(c)
                    Next

                End If


                Dim a As Integer = 0
                ' Each line length is written as two bytes, high first, after the text. CUShort
                ' converts the stored string and throws for lines longer than 65535 chars.
                For a = 0 To EncodeStrings.Count - 1
                    stringcahe = Encodemake2byte(Hex(CUShort(EncodeStrings.Item(a))))
                    strang1 = Integer.Parse(stringcahe.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                    strang2 = Integer.Parse(stringcahe.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)

                    binwriter.Write(Convert.ToByte(strang1))
                    binwriter.Write(Convert.ToByte(strang2))

                Next

                ' Closing flushes the appended bytes. Clearing the flag stops the catch handlers
                ' from closing an already closed writer.
                binwriter.Close()
                SaveEncodeFileclose = 0
                EncodeSaveFile = ""
                LBStatus.Content = "Bin file Created and Saved"
                MsgBox("Bin File Saved Sussesfully")

            End If

        Catch ex As Exception
            ' The flag is 1 only between opening the writer and the normal close, so the writer is
            ' closed only when it is still open.
            If SaveEncodeFileclose = 1 Then
                binwriter.Close()
            End If
            SaveEncodeFileclose = 0
            LBStatus.Content = "Error! Encoding not Supported "
            LBTotalChar.Content = "Error"
            LBTotalString.Content = "Error"
            EncodeSaveFile = ""
            MsgBox("Error! File not Saved, Try Again")
        End Try


    End Sub

    ''' <summary>
    ''' Results go into the shared fields and labels, not the return value, which is always Nothing.
    ''' Callers read Encodestring and Encodebinarray afterwards. Input is used for the first two
    ''' passes; the third pass opens EncodeopenFile, and every caller passes that same path.
    ''' </summary>
    Private Function Encoding(ByVal Input As String) As String

        Try
            'Variables Add
            chekstring = ""
            Encodebinarray.Remove(0, Encodebinarray.Length)
            EncodeStrings.Clear()
            Storestring.Remove(0, Storestring.Length)
            TotalCharacters = 0
            Encodestring.Remove(0, Encodestring.Length)
            BinfileSize = 0
            LBTotalChar.Content = ""
            LBTotalString.Content = ""
            PBarIn.Visibility = Visibility.Visible

            Dim Barcount As Integer = 0
            'Variable Add

            txtReader = New StreamReader(Input)

            txtReaderclose = 1
            ' The first pass only counts lines for the progress bar maximum. DoEvents keeps the
            ' window responsive during the long read.
            While txtReader.Peek() <> -1
                Encoderead = txtReader.ReadLine()

                System.Windows.Forms.Application.DoEvents()
                Barcount = Barcount + 1
            End While
            PBarIn.Maximum = Barcount
            Barcount = 0

            txtReader.Close()
            txtReaderclose = 0
            ' The reader is reopened because a StreamReader cannot be rewound to the start for the
            ' second pass.
            txtReader = New StreamReader(Input)
            'Valiable Assighn
            txtReaderclose = 1
            While txtReader.Peek() <> -1

                System.Windows.Forms.Application.DoEvents()

                Encoderead = txtReader.ReadLine()
                Barcount = Barcount + 1
                'Variable Add
                Encodestring.AppendLine(Encoderead)


                Storestring.Append(Encoderead)
                chekstring = chekstring & Encoderead
                TotalCharacters = TotalCharacters + Encoderead.Length
                Dim UTF As New UTF8Encoding


                ' Counts UTF-8 bytes per line without line breaks, matching what the UTF-8 save
                ' writes from chekstring.
                BinfileSize = BinfileSize + UTF.GetByteCount(Encoderead)

                'Stores the length of each line up as elements in an array
                EncodeStrings.Add(CStr(Encoderead.Length))

                PBarIn.Value = Barcount
                'Variable Add
            End While

            txtReader.Close()
            txtReaderclose = 0

            ' The preview header mirrors the saved header as hex text. For example, 2 lines in
            ' UTF-8 mode totalling 7 bytes gives "0000 0002 00 0007 " and then a line break.
            Encodebinarray.AppendFormat("{0:X2}", &H0)
            Encodebinarray.AppendFormat("{0:X2}", &H0)
            Encodebinarray.Append(" ")
            ' The preview and the saved header both take the line count from the parsed lines.
            Encodebinarray.AppendFormat("{0:X4}", EncodeStrings.Count)
            Encodebinarray.Append(" ")
            If UTF16.IsChecked = True Then
                Encodebinarray.AppendFormat("{0:X2}", &H1)
                Encodebinarray.AppendFormat("{0:X2}", &H0)
            End If

            Encodebinarray.AppendFormat("{0:X2}", &H0)
            Encodebinarray.Append(" ")

            If UTF16.IsChecked = True Then

                Encodebinarray.AppendFormat("{0:X4}", TotalCharacters)

            Else

                Encodebinarray.AppendFormat("{0:X4}", BinfileSize)


            End If


            Encodebinarray.AppendLine(" ")
            ' The third pass re-reads the file to render the encoded text as hex after the header
            ' line.
            txtReader = New StreamReader(EncodeopenFile)
            'Valiable Assighn
            txtReaderclose = 1

            If UTF16.IsChecked = True Then
                While txtReader.Peek() <> -1


                    System.Windows.Forms.Application.DoEvents()


                    ' The arguments select big-endian with no byte-order mark, matching the byte
                    ' order of the BigEndianUnicode writer used when saving.
                    Dim stringencodeUTF16 As New UnicodeEncoding(True, False)
                    Dim stringInUTF16 As String
                    stringInUTF16 = txtReader.ReadLine
                    Dim encbuffer16() As Byte = stringencodeUTF16.GetBytes(stringInUTF16)
                    Dim asd As Integer = 0

                    For Each byteVal As Byte In encbuffer16
                        ' While a save writer is open the bytes go to the file; otherwise they go
                        ' to the preview, where asd pairs bytes so each UTF-16 code unit shows as
                        ' four digits and a space. For example "A" becomes "0041 ".
                        If SaveEncodeFileclose = 1 Then

                            binwriter.Write(byteVal)

                        Else

                            If asd = 1 Then

                                Encodebinarray.AppendFormat("{0:X2}", byteVal)
                                Encodebinarray.Append(" ")

                                asd = 0

                            Else

                                Encodebinarray.AppendFormat("{0:X2}", byteVal)
                                asd = asd + 1

                            End If
                        End If

                    Next

                End While
            Else


                While txtReader.Peek() <> -1

                    System.Windows.Forms.Application.DoEvents()
                    Dim stringencodeUTF8 As New UTF8Encoding
                    Dim stringInUTF8 As String
                    stringInUTF8 = txtReader.ReadLine()
                    Dim encbuffer8() As Byte = stringencodeUTF8.GetBytes(stringInUTF8)


                    ' In UTF-8 mode each byte is shown separately. For example "é" becomes "C3 A9
                    ' ".
                    For Each byteVal As Byte In encbuffer8

                        Encodebinarray.AppendFormat("{0:X2}", byteVal)
                        Encodebinarray.Append(" ")

                    Next

                End While
            End If


            txtReader.Close()
            txtReaderclose = 0

            Dim a As Integer = 0
            ' Line lengths appear in the preview as four hex digits each, such as "0005 " for a
            ' five-char line. Hex converts the stored string to a number before formatting.
            For a = 0 To EncodeStrings.Count - 1
                Dim stringcache = Encodemake2byte(Hex(EncodeStrings.Item(a)))


                Dim strang1 As Integer
                Dim strang2 As Integer

                strang1 = Integer.Parse(stringcache.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                strang2 = Integer.Parse(stringcache.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)

                Encodebinarray.AppendFormat("{0:X2}", strang1)
                Encodebinarray.AppendFormat("{0:X2}", strang2)

                Encodebinarray.Append(" ")

            Next

            LBTotalChar.Content = CStr(TotalCharacters)
            LBTotalString.Content = CStr(EncodeStrings.Count)
            LBStatus.Content = "Text File Imported and Encoded to Bin"
            INTextBox.Text = Encodestring.ToString.TrimEnd
            PBarIn.Visibility = Visibility.Hidden

        Catch ex As Exception
            'Variable Close Reset
            If SaveEncodeFileclose = 1 Then
                binwriter.Close()
            End If
            SaveEncodeFileclose = 0
            If txtReaderclose = 1 Then
                txtReader.Close()
            End If
            txtReaderclose = 0
            LBStatus.Content = "Error! Encoding not Supported "
            LBTotalChar.Content = "Error"
            LBTotalString.Content = "Error"
            EncodeSaveFile = ""
            PBarIn.Visibility = Visibility.Hidden
            System.Windows.Forms.MessageBox.Show("Error! Current Text Encoding not Supported")
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Left-pads a hex string with zeros to four digits. For example "12C" becomes "012C" and "5"
    ''' becomes "0005". Strings of four or more digits are returned unchanged.
    ''' </summary>
    Private Function Encodemake2byte(ByVal Input As String) As String

        If Input.Length = 1 Then
            Input = "000" + Input

        ElseIf Input.Length = 2 Then
            Input = "00" + Input

        ElseIf Input.Length = 3 Then
            Input = "0" + Input

        Else
            Input = Input

        End If

        Return Input

    End Function

    ''' <summary>
    ''' Left-pads a single hex digit to two, so "A" becomes "0A". Any other length is returned
    ''' unchanged.
    ''' </summary>
    Private Function Encodemake1byte(ByVal Input As String) As String

        If Input.Length = 1 Then
            Input = "0" + Input
        Else
            Input = Input
        End If

        Return Input

    End Function

    ''' <summary>
    ''' Re-runs the encoding with the new mode when a file is already loaded, so the preview, counts
    ''' and save fields match the selection. With no file loaded, only the boxes are cleared.
    ''' </summary>
    Private Sub UTF8_Checked(sender As Object, e As RoutedEventArgs) Handles UTF8.Checked
        INTextBox.Text = ""
        OutBinBox.Text = ""
        If EncodeopenFile = "" Then

        Else
            Encoding(EncodeopenFile)
            INTextBox.Text = Encodestring.ToString.TrimEnd
            OutBinBox.Text = Encodebinarray.ToString()
            SaveBinDecode.IsEnabled = True
            LBStatus.Content = "UTF-8 Seleceted and Text File Encoded to Bin"
        End If
    End Sub

    ''' <summary>
    ''' Mirrors UTF8_Checked for UTF-16 mode. It re-encodes the loaded file so the header gains the
    ''' 01 00 marker and the size field becomes the character total.
    ''' </summary>
    Private Sub UTF16_Checked(sender As Object, e As RoutedEventArgs) Handles UTF16.Checked
        INTextBox.Text = ""
        OutBinBox.Text = ""
        If EncodeopenFile = "" Then

        Else
            Encoding(EncodeopenFile)
            INTextBox.Text = Encodestring.ToString.TrimEnd
            OutBinBox.Text = Encodebinarray.ToString()
            SaveBinDecode.IsEnabled = True
            LBStatus.Content = "UTF-16 Seleceted and Text File Encoded to Bin"
        End If
    End Sub

End Class
