' Decodes a binary string file into text, shows a hex dump of its bytes beside the text, and lets
' the decoded text be saved as a .txt file. The open handler reads a big-endian header, then a
' block of text, then a table of per-string lengths at the end of the file. It uses those lengths
' to split the text block into lines, decoding either UTF-16 big-endian code units or characters
' from a UTF-8 StreamReader, depending on the header's fifth byte. The decoded text stays in the
' shared Decodestring builder, and the save button is enabled only after a successful open, so
' saving always has something to write. The integer flags beside each reader or writer record
' whether it is open, so the error handlers close only what was opened.
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Text
Partial Public Class BintoText
    'Decode tab variables
    Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog
    Dim SaveFileDialog1 As New System.Windows.Forms.SaveFileDialog
    Dim DecodeopenFile As String
    Dim Decodebuffer() As Byte
    ''' <summary>
    ''' Length entries from the table at the end of the file, one per string in file order; the
    ''' decode loops index it by string number.
    ''' </summary>
    Dim Decodearray As New ArrayList
    ''' <summary>
    ''' Decoded text, one line per string; the save handler writes it as is, while the output box
    ''' gets a trimmed copy.
    ''' </summary>
    Dim Decodestring As New System.Text.StringBuilder
    ''' <summary>
    ''' Hex dump for the input box: header words, then text bytes, then table entries, each followed
    ''' by a space.
    ''' </summary>
    Dim Binread As New System.Text.StringBuilder

    Dim BinReader As BinaryReader
    Dim TotalCharacters As Integer = 0
    Dim TotalStrings As Integer = 0
    ''' <summary>
    ''' Set to 1 while BinReader holds an open file and back to 0 after Close, so the Catch block
    ''' closes it only when needed; the other close flags work the same way for their own reader or
    ''' writer.
    ''' </summary>
    Dim BinReaderclose As Integer = 0
    Dim SaveDecodeFile As StreamWriter
    Dim SaveDecodeFileclose As Integer = 0


    Dim CurrentStrings As Integer = 0
    Dim txtReader As StreamReader
    Dim txtReaderclose As Integer = 0


    ''' <summary>
    ''' Clears the decoded text, the hex dump, the length table and the labels, and disables saving,
    ''' so the tab starts with no file loaded.
    ''' </summary>
    Private Function LoadTab()

        LBStatus.Content = "Select Bin File for Decoding"
        INBinStatus.Content = "Nothing Selected"

        Decodestring.Remove(0, Decodestring.Length)
        Binread.Remove(0, Binread.Length)
        Decodebuffer = Nothing
        Decodearray.Clear()
        LBTotalChar.Content = ""
        LBTotalString.Content = ""
        InBinTextBox.Text = ""
        OutTextBox.Text = ""
        SaveTextDecode.IsEnabled = False
        PBarIn.Visibility = Windows.Visibility.Hidden

        Return Nothing
    End Function


    Private Sub OpenBinDecode_Click(sender As Object, e As RoutedEventArgs) Handles OpenBinDecode.Click
        Try

            OpenFileDialog1.Filter = "bin Files|*.bin;*.bin;*.bin;*.bin"
            ' The name is cleared before the dialog opens, so an empty name afterwards means the
            ' dialog was cancelled.
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Select Bin File for Decoding"
                Exit Sub
            End If
            DecodeopenFile = OpenFileDialog1.FileName

            InBinTextBox.Text = ""
            OutTextBox.Text = ""
            LBTotalChar.Content = ""
            LBTotalString.Content = ""
            Decodestring.Remove(0, Decodestring.Length)
            Binread.Remove(0, Binread.Length)
            Decodebuffer = Nothing


            Dim TableOffset As Integer = 0
            Dim currentstring As String = ""
            Dim Singlestring As String = ""
            Dim stringtotal As Integer
            Dim Finalloop As Integer

            Decodearray.Clear()

            Dim vartype As Integer
            Dim Current As Integer


            BinReader = New BinaryReader(New FileStream(DecodeopenFile, FileMode.Open, FileAccess.Read))
            BinReaderclose = 1
            PBarIn.Visibility = Windows.Visibility.Visible
            Current = 0
            BinReader.BaseStream.Seek(0, SeekOrigin.Begin)
            Decodebuffer = BinReader.ReadBytes(2)
            ' The first header word goes only into the hex dump, and TotalStrings is overwritten
            ' below. Words are big-endian: bytes 01 2C give 1*256 + 44 = 300.
            TotalStrings = Decodebuffer(0) * 256 + Decodebuffer(1)
            Decodebuffer = Nothing

            CurrentStrings = TotalStrings
            Binread.Append(Encodemake2byte(Hex(CurrentStrings)))
            Binread.Append(" ")

            BinReader.BaseStream.Seek(2, SeekOrigin.Begin)
            Decodebuffer = BinReader.ReadBytes(2)
            TotalStrings = Decodebuffer(0) * 256 + Decodebuffer(1)
            Decodebuffer = Nothing
            LBTotalString.Content = CStr(TotalStrings)

            PBarIn.Maximum = TotalStrings

            CurrentStrings = TotalStrings
            Binread.Append(Encodemake2byte(Hex(CurrentStrings)))
            Binread.Append(" ")
            ' Byte 4 picks the layout: 1 means UTF-16 text starting at byte 9, and any other value
            ' means UTF-8 text starting at byte 7.
            Decodebuffer = BinReader.ReadBytes(1)
            vartype = Decodebuffer(0)

            If vartype = 1 Then
                CurrentStrings = Decodebuffer(0)
                Binread.Append(Encodemake1byte(Hex(CurrentStrings)))
                Decodebuffer = BinReader.ReadBytes(2)
                CurrentStrings = Decodebuffer(0) * 256 + Decodebuffer(1)
                Binread.Append(Encodemake2byte(Hex(CurrentStrings)))
                Binread.Append(" ")
                Decodebuffer = BinReader.ReadBytes(2)
                ' The header stores a count of UTF-16 code units, so it is doubled to get a byte
                ' length. For example, 00 0A gives 20 bytes, a table starting at byte 29, and a
                ' label showing 10.
                TotalCharacters = (Decodebuffer(0) * 256 + Decodebuffer(1)) * 2
                INBinStatus.Content = "UTF - 16 Bin File"

                LBTotalChar.Content = CStr(TotalCharacters / 2)

                CurrentStrings = TotalCharacters
                Binread.Append(Encodemake2byte(Hex(CurrentStrings / 2)))
                Binread.AppendLine(" ")

                TableOffset = TotalCharacters + 9


            Else
                CurrentStrings = Decodebuffer(0)
                Binread.Append(Encodemake1byte(Hex(CurrentStrings)))
                Binread.Append(" ")
                Decodebuffer = BinReader.ReadBytes(2)
                ' Here the word is the byte length of the UTF-8 text, so the table starts at 7
                ' plus this value.
                TotalCharacters = Decodebuffer(0) * 256 + Decodebuffer(1)
                INBinStatus.Content = "UTF - 8 Bin File"

                LBTotalChar.Content = CStr(TotalCharacters)

                CurrentStrings = TotalCharacters
                Binread.Append(Encodemake2byte(Hex(CurrentStrings)))
                Binread.AppendLine(" ")
                BinReader.BaseStream.Seek(7, SeekOrigin.Begin)
                ' Copies exactly TotalCharacters text bytes into the hex dump. A file shorter than
                ' that ends the loop at end of stream instead.
                While BinReader.BaseStream.Position < BinReader.BaseStream.Length
                    System.Windows.Forms.Application.DoEvents()
                    PBarIn.Value = Current
                    If Current = TotalCharacters Then
                        Exit While
                    End If
                    Decodebuffer = BinReader.ReadBytes(1)

                    Singlestring = Encodemake1byte(Hex(Decodebuffer(0)))
                    Binread.Append(Singlestring)
                    Binread.Append(" ")

                    Current += 1
                End While
                Current = 0
                TableOffset = TotalCharacters + 7

            End If

            Dim D2 As String = "0"
            Dim D1 As String = "0"
            Dim TempString As String = "0"

            BinReader.BaseStream.Seek(TableOffset, SeekOrigin.Begin)
            ' Every remaining 2-byte word up to the end of the file is taken as one string length.
            While BinReader.PeekChar <> -1
                Decodebuffer = BinReader.ReadBytes(2)

                ' This reuses TotalCharacters, so after the loop it holds the last length entry;
                ' the table's offset stays in TableOffset.
                TotalCharacters = Decodebuffer(0) * 256 + Decodebuffer(1)
                Decodearray.Add(TotalCharacters)

            End While
            BinReader.Close()
            BinReaderclose = 0

            ' The table pass closed the reader, so the UTF-16 path opens the file again to read
            ' the text from byte 9.
            If vartype = 1 Then
                BinReader = New BinaryReader(New FileStream(DecodeopenFile, FileMode.Open, FileAccess.Read))
                BinReaderclose = 1

            Else

                Dim Readvar As FileStream
                Readvar = New FileStream(DecodeopenFile, FileMode.Open, FileAccess.Read, FileShare.None)
                ' The text starts after the 7-byte header, which is skipped as bytes, not as
                ' decoded characters.
                Readvar.Seek(7, SeekOrigin.Begin)
                txtReaderclose = 1
                txtReader = New StreamReader(Readvar, System.Text.Encoding.UTF8)


            End If

            If vartype = 1 Then
                BinReader.BaseStream.Seek(9, SeekOrigin.Begin)

                ' The end of the file is found by position, because PeekChar decodes the next
                ' bytes as UTF-8 and throws on many UTF-16 code units, such as D5 5C.
                While BinReader.BaseStream.Position < BinReader.BaseStream.Length
                    System.Windows.Forms.Application.DoEvents()
                    PBarIn.Value = Current
                    If Current = TotalStrings Then
                        Exit While
                    End If
                    ' The entry counts code units, so the inner loop reads twice that many bytes.
                    stringtotal = Decodearray.Item(Current)
                    For jj = 1 To stringtotal
                        Decodebuffer = BinReader.ReadBytes(2)
                        D2 = Encodemake1byte(Hex(Decodebuffer(0)))
                        D1 = Encodemake1byte(Hex(Decodebuffer(1)))
                        ' Each pair is one big-endian code unit: 00 41 becomes &H0041, which is
                        ' 65, the letter A.
                        TempString = ChrW(CInt("&H" & D2 & D1))
                        currentstring = currentstring & TempString
                        Binread.Append(D2)
                        Binread.Append(D1)
                        Binread.Append(" ")
                    Next


                    ' Only the last string is added without a line break, so the text does not end
                    ' with an empty line.
                    If Current = TotalStrings - 1 Then
                        Decodestring.Append(currentstring)
                        currentstring = ""
                        Current += 1
                    Else
                        Decodestring.AppendLine(currentstring)
                        currentstring = ""

                        Current += 1
                    End If

                End While


            Else
                Finalloop = 0
                ' The Step value is evaluated once while Finalloop is 0, so the step is 1. Table
                ' entries here count characters returned by StreamReader.Read, not bytes.
                For outerloop = 0 To TotalStrings - 1 Step Finalloop + 1

                    System.Windows.Forms.Application.DoEvents()
                    PBarIn.Value = Current

                    stringtotal = Decodearray.Item(Current)
                    For Innerloop = 0 To stringtotal - 1 Step Finalloop + 1
                        currentstring = currentstring & ChrW(txtReader.Read())

                    Next Innerloop
                    Finalloop = 0
                    ' Unlike the UTF-16 path, the last string also gets a line break. TrimEnd
                    ' drops it from the output box, but the saved text keeps it.
                    Decodestring.AppendLine(currentstring)
                    currentstring = ""
                    Current += 1
                Next outerloop
            End If


            If vartype <> 1 Then
                txtReader.Close()
            End If

            ' In the UTF-8 path the text was read through StreamReader and BinReader was closed
            ' after the table pass, so the file is opened again to dump the table.
            If vartype <> 1 Then
                BinReader = New BinaryReader(New FileStream(DecodeopenFile, FileMode.Open, FileAccess.Read))
                BinReaderclose = 1
            End If
            ' The table bytes are added to the hex dump after the text bytes, in the same order
            ' they appear in the file.
            BinReader.BaseStream.Seek(TableOffset, SeekOrigin.Begin)
            While BinReader.PeekChar <> -1
                Decodebuffer = BinReader.ReadBytes(2)

                D2 = Encodemake1byte(Hex(Decodebuffer(0)))
                D1 = Encodemake1byte(Hex(Decodebuffer(1)))

                Binread.Append(D2)
                Binread.Append(D1)
                Binread.Append(" ")

            End While
            InBinTextBox.Text = Binread.ToString
            LBStatus.Content = "Bin File Imported"

            ' TrimEnd removes trailing line breaks and any trailing whitespace of the last string
            ' from the displayed text only.
            OutTextBox.Text = Decodestring.ToString.TrimEnd
            Decodearray.Clear()
            Decodebuffer = Nothing

            LBStatus.Content = "Bin File Imported and Decoded to Text"

            BinReader.Close()
            BinReaderclose = 0

            SaveTextDecode.IsEnabled = True
            PBarIn.Visibility = Windows.Visibility.Hidden

        Catch ex As Exception
            ' Any exception in the read, including a header or table that ends mid-word, lands
            ' here. Only the readers still marked open are closed, and saving is disabled.
            If BinReaderclose = 1 Then
                BinReader.Close()
                BinReaderclose = 0
            End If
            If txtReaderclose = 1 Then
                txtReader.Close()
                txtReaderclose = 0
            End If
            SaveTextDecode.IsEnabled = False

            BinReaderclose = 0
            PBarIn.Visibility = Windows.Visibility.Hidden
            InBinTextBox.Text = ""
            LBStatus.Content = "Error! Corrupt or not a UC Bin File"
            INBinStatus.Content = "Error!"
            LBTotalChar.Content = "Error!"
            LBTotalString.Content = "Error!"
            System.Windows.Forms.MessageBox.Show("Error! Corrupt or not a UC.Bin File")
        End Try

    End Sub

    Private Sub SaveTextDecode_Click(sender As Object, e As RoutedEventArgs) Handles SaveTextDecode.Click
        Try

            SaveFileDialog1.Filter = "txt Files|*.txt"
            SaveFileDialog1.ShowDialog()

            ' An empty name means the dialog was cancelled or no name was chosen.
            If SaveFileDialog1.FileName = "" Or SaveFileDialog1.FileName = "SaveFileDialog1" Then
                MsgBox("File Name not Selected")
                LBStatus.Content = "File Name not Selected for Saving"
                Exit Sub
            End If
            ' An existing file is removed first, so the new text replaces it completely.
            If System.IO.File.Exists(SaveFileDialog1.FileName) = True Then
                System.IO.File.Delete(SaveFileDialog1.FileName)
            End If

            ' StreamWriter opened with a path writes UTF-8 by default.
            SaveDecodeFile = New StreamWriter(SaveFileDialog1.FileName)
            SaveDecodeFileclose = 1
            SaveDecodeFile.Write(Decodestring.ToString)
            SaveDecodeFile.Close()
            SaveDecodeFile.Dispose()
            ' The name is cleared after a save, so that cancelling the next save dialog leaves it
            ' empty and is caught by the check above.
            SaveFileDialog1.FileName = ""
            SaveDecodeFileclose = 0

            LBStatus.Content = "Text File Saved Sussesfully"
            MsgBox("Text File Saved Sussesfully")


        Catch exError As Exception
            If SaveDecodeFileclose = 1 Then
                SaveDecodeFile.Close()
                SaveDecodeFile.Dispose()
                SaveFileDialog1.FileName = ""
            End If
            SaveDecodeFileclose = 0
            LBStatus.Content = "Error! File not Saved, Try Again"
            INBinStatus.Content = "Error!"
            LBTotalChar.Content = "Error!"
            LBTotalString.Content = "Error!"
            System.Windows.Forms.MessageBox.Show("Error! File not Saved, Try Again")
        End Try

    End Sub

    ''' <summary>
    ''' Left-pads a hex string to four digits: "A" gives "000A" and "12C" gives "012C". Strings of
    ''' any other length, including four or more digits, are returned unchanged.
    ''' </summary>
    Private Function Encodemake2byte(ByVal Input As String) As String

        If Input.Length = 1 Then
            Return "000" & Input
        ElseIf Input.Length = 2 Then
            Return "00" & Input
        ElseIf Input.Length = 3 Then
            Return "0" & Input
        Else
            Return Input
        End If

    End Function

    ''' <summary>
    ''' Left-pads a one-digit hex string to two digits, so byte 5 gives "05". Other lengths are
    ''' returned as they are.
    ''' </summary>
    Private Function Encodemake1byte(ByVal Input As String) As String

        If Input.Length = 1 Then
            Return "0" & Input
        Else
            Return Input
        End If

    End Function

End Class
