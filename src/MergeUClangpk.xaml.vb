' Builds a .PK package from up to three user-chosen files and shows a preview of each file as it
' is opened. The version box, the mode radio buttons and the button enabling force an order of
' steps. In Normal mode that is a version, then the bookmark, bin and pb files; in Cloud mode it
' is a version and then the bin file only. Each Open handler stores its chosen path in a field and
' fills a preview box. BtnMerge_Click later reopens those paths and copies their raw bytes into
' the output, each behind a two-byte big-endian length prefix. The reader and writer fields are
' shared between handlers, and each has an Integer flag that is 1 while it is open, so a Catch
' block closes only what is still open.
Imports System.IO
Imports System.Byte
Class MergeUClangpk
    Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog	' Selecting bin file to Merge
    Dim SaveFileDialog1 As New System.Windows.Forms.SaveFileDialog     ' saving file
    Dim BinReader As BinaryReader ' binReader, open for Read Help Data
    ''' <summary>
    ''' Set to 1 right after BinReader opens a file and back to 0 after Close, so the Catch blocks
    ''' close the reader only while it is still open; the other two close flags follow the same rule
    ''' for their own objects.
    ''' </summary>
    Dim BinReaderclose As Integer = 0
    Dim binwriter As BinaryWriter	' Binwriter object
    Dim Binwriterclose As Integer = 0
    Dim txtReader As StreamReader	' Stream Reader for reading text file like bk, pb
    Dim txtReaderclose As Integer = 0
    ''' <summary>
    ''' Paths of the opened bin, pb and bk files. Merge reopens these paths instead of using the
    ''' preview text, so nothing done to a preview changes the bytes that are written.
    ''' </summary>
    Dim BinFileSave As String
    Dim PbFileSave As String
    Dim BkFileSave As String
    Dim Decodearray As New ArrayList	' Main array used for Decoding data
    Dim Decodebuffer() As Byte	' used for temporary storage of Data Read from pb file
    Dim Decodestring As New Text.StringBuilder ' used for storing Hex Data 
    Dim Strings As String	' used for temporary storage of string data
    Dim TotalCharacters As Integer	' used for calculating total english corresponding to instr
    ''' <summary>
    ''' Counts accepted non-placeholder edits of the version box; TextBoxvr_TextChanged enables
    ''' nothing while this is still 0.
    ''' </summary>
    Dim StartCount As Integer = 0	' used for knowing that version is written or not
    Dim TotalStrings As Integer	' Tital Strings
    Dim loadbool As Boolean = False	' used to make sure that on load, flag of text change event should not be rising, to avoid  unvanted events
    ''' <summary>
    ''' Hex dump shown in TextBoxbin, cleared and rebuilt by each BtnBin_Click.
    ''' </summary>
    Dim Binread As New Text.StringBuilder	' used for storing Hex Data 
    Dim CurrentStrings As Integer	' Current Lenght of String 

	''' <summary>
	''' Puts the page back to its start: red bold placeholder version, every Open and Merge button
	''' off, previews and buffers cleared, Normal selected and the default picture shown. loadbool
	''' is raised first so that the TextChanged caused by writing the placeholder is ignored.
	''' </summary>
	Private Function LoadTab()	' Loading Tab
		loadbool = True	' on load flag => true
		StartCount = 0	' in start, version not written
		TextBoxvr.Foreground = Windows.Media.Brushes.Red	' red fore color
		TextBoxvr.FontWeight = Windows.FontWeights.Bold	' bold char
		TextBoxvr.Text = "Enter Version Here"
		PBarIn.Maximum = 0
		PBarIn.Value = 0
		LBStatus.Content = "Please Enter Version Number First"
		Decodestring.Remove(0, Decodestring.Length)
		Binread.Remove(0, Binread.Length)
		Decodebuffer = Nothing
		Decodearray.Clear()	' clearning decode array First
		Normal.IsChecked = True
		BtnBK.IsEnabled = False
		Btnpb.IsEnabled = False
		BtnBin.IsEnabled = False
		BtnMerge.IsEnabled = False
		BPic.Source = New System.Windows.Media.Imaging.BitmapImage(New System.Uri("/UCBinDecoder;component/Images/NoImage.png", UriKind.Relative))
		TextBoxbk.Text = ""
		TextBoxadd.Text = ""
		TextBoxbin.Text = ""
		TextBoxpb.Text = ""
		Return Nothing
	End Function

    ''' <summary>
    ''' Reads the pb file as text for the preview only; Merge copies the file's bytes again from
    ''' PbFileSave, so the TrimEnd below affects the preview and not the package.
    ''' </summary>
    Private Sub BtnPB_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btnpb.Click	' for Pb Button, Opens New PB File
        Try

            OpenFileDialog1.Filter = "Help Files|*.pb"
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            ' Cancelling the dialog leaves FileName as the empty string set just above, so the
            ' handler ends and the saved path is left as it was.
            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Select pb File for Merging"

                Exit Sub
            End If

            Dim pb As String = ""
            PbFileSave = OpenFileDialog1.FileName
            txtReader = New StreamReader(PbFileSave)
            txtReaderclose = 1
            pb = txtReader.ReadToEnd
            TextBoxpb.Text = pb.TrimEnd
            txtReader.Close()
            txtReaderclose = 0

            ' The pb file is the last input in Normal mode, so Merge becomes available here.
            BtnMerge.IsEnabled = True
            LBStatus.Content = "Now Click on Merge, to uclang File"
            Exit Sub


        Catch ex As Exception
            If txtReaderclose = 1 Then
                txtReaderclose = 0
                txtReader.Close()
            End If

            LBStatus.Content = "Error!, Try Again"
            MsgBox("Error!, File not Open Successfully")

        End Try
    End Sub
    Private Sub BtnBK_Click(sender As Object, e As EventArgs) Handles BtnBK.Click
        Try
            OpenFileDialog1.Filter = "BookMark Files|*.BK"
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Select bookmark File for Merging"

                Exit Sub
            End If

            Dim pb As String = ""
            BkFileSave = OpenFileDialog1.FileName
            txtReader = New StreamReader(BkFileSave)
            txtReaderclose = 1
            pb = txtReader.ReadToEnd

            ' The bookmark file must hold at least three comma-separated fields: the bookmark
            ' text, the TextBoxadd value and a Base64 image. With fewer fields or invalid Base64
            ' the code throws and ends in the Catch; any fields after the third are ignored.
            Dim coll() As String
            coll = pb.Split(CChar(","))

            TextBoxbk.Text = coll(0).ToString
            TextBoxadd.Text = coll(1).ToString
            pb = coll(2)
            ' The decoded bytes are wrapped in a MemoryStream and given to a BitmapImage between
            ' BeginInit and EndInit, then shown in BPic.
            Dim Imagedecode As Byte() = Convert.FromBase64String(pb)
            Dim String_stream As MemoryStream = New MemoryStream(Imagedecode)

            Dim imageSource As System.Windows.Media.Imaging.BitmapImage = New System.Windows.Media.Imaging.BitmapImage()
            imageSource.BeginInit()
            imageSource.StreamSource = String_stream
            imageSource.EndInit()
            BPic.Source = imageSource

            txtReader.Close()
            txtReaderclose = 0

            ' In Normal mode the bin file comes after the bookmark, so only the Bin button opens
            ' up here.
            BtnBin.IsEnabled = True
            LBStatus.Content = "Now Click on Open Button in Bin File"
            Exit Sub


        Catch ex As Exception
            If txtReaderclose = 1 Then
                txtReaderclose = 0
                txtReader.Close()
            End If

            LBStatus.Content = "Error!, Try Again"
            MsgBox("Error!, File not Open Successfully")
        End Try
    End Sub
    Private Sub BtnBin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnBin.Click ' for Bin Button, Opens New bin File For Merge
        Try
            OpenFileDialog1.Filter = "UCBin Files|*.bin"
            OpenFileDialog1.FileName = ""

            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Select bin File for Merging"

                Exit Sub
            End If
            BinFileSave = OpenFileDialog1.FileName
            ' Opening the bin file, opening for reading purpose
            BinReader = New BinaryReader(New FileStream(BinFileSave, FileMode.Open, FileAccess.Read))
            BinReaderclose = 1
            Binread.Remove(0, Binread.Length)

            ' O counts the bytes consumed so far and is used as the progress bar value.
            Dim O As Integer = 0
            ' To read bin File after translation (if any changes are made), if reaching end of file, loop will break
            BinReader.BaseStream.Seek(0, SeekOrigin.Begin) 'moving to first byte

            Dim chara As String = "0"
            Dim charb As String = "0"

			' The header is read as big-endian fields: two bytes into CurrentStrings, two into
			' TotalStrings, then one type byte. Each value goes into the preview as hex padded to
			' its width; for example, bytes 01 2C give 300, Hex "12C" and then "012C".
			Decodebuffer = BinReader.ReadBytes(2)
			CurrentStrings = Decodebuffer(0) * 256 + Decodebuffer(1)	' for ByteStrings 
			O = O + 2
			PBarIn.Value = O
			' counting
			Binread.Append(Encodemake2byte(Hex(CurrentStrings)))
			Binread.Append(" ")

			Decodebuffer = BinReader.ReadBytes(2)
			O = O + 2
			PBarIn.Value = O
			TotalStrings = Decodebuffer(0) * 256 + Decodebuffer(1)
			Decodebuffer = Nothing
			Binread.Append(Encodemake2byte(Hex(TotalStrings)))
			Binread.Append(" ")

			Decodebuffer = BinReader.ReadBytes(1)
			O = O + 1
			PBarIn.Value = O
			' A type byte of 1 means two more two-byte fields follow and the rest of the file is
			' shown as two-byte units. Any other value means one two-byte count N follows, then N
			' single bytes, then two-byte units to the end.
			Select Case Decodebuffer(0)
				Case 1
					CurrentStrings = Decodebuffer(0)
					Binread.Append(Encodemake1byte(Hex(CurrentStrings)))
					Binread.Append(" ")

					Decodebuffer = BinReader.ReadBytes(2)
					O = O + 2
					PBarIn.Value = O
					CurrentStrings = Decodebuffer(0) * 256 + Decodebuffer(1)
					Binread.Append(Encodemake2byte(Hex(CurrentStrings)))
					Binread.Append(" ")

					Decodebuffer = BinReader.ReadBytes(2)
					O = O + 2
					PBarIn.Value = O
					' The count is doubled here and halved again for display, so the preview shows
					' the stored value; for example, 00 05 gives TotalCharacters 10 and the text
					' "0005".
					TotalCharacters = (Decodebuffer(0) * 256 + Decodebuffer(1)) * 2
					CurrentStrings = TotalCharacters
					Binread.Append(Encodemake2byte(Hex(CurrentStrings / 2)))
					Binread.AppendLine(" ")

					' The loop ends at the end of the stream. PeekChar is not used here, because it
					' decodes the next bytes as UTF-8 and throws on many UTF-16 code units.
					While BinReader.BaseStream.Position < BinReader.BaseStream.Length
						System.Windows.Forms.Application.DoEvents()
						Decodebuffer = BinReader.ReadBytes(2)
						O = O + 2
						PBarIn.Value = O
						chara = Encodemake1byte(Hex(Decodebuffer(0)))
						charb = Encodemake1byte(Hex(Decodebuffer(1)))
						Binread.Append(chara)
						Binread.Append(charb)
						Binread.Append(" ")
					End While

				Case Else
					CurrentStrings = Decodebuffer(0)	' for file version 
					Binread.Append(Encodemake1byte(Hex(CurrentStrings)))
					Binread.Append(" ")

					Decodebuffer = BinReader.ReadBytes(2)
					TotalCharacters = Decodebuffer(0) * 256 + Decodebuffer(1)
					O = O + 2
					PBarIn.Value = O
					CurrentStrings = TotalCharacters
					Binread.Append(Encodemake2byte(Hex(CurrentStrings)))
					Binread.AppendLine(" ")

					Dim collector As Integer = 0
					While BinReader.BaseStream.Position < BinReader.BaseStream.Length
						System.Windows.Forms.Application.DoEvents()
						' collector is never reset, so only the first pass of the outer loop reads
						' the N single bytes and later passes read two-byte units only. For
						' example, N = 3 with seven bytes left shows "AA BB CC DDEE FF00". If
						' fewer than N bytes remain, ReadBytes returns an empty array, indexing it
						' throws and the handler ends in the Catch.
						While collector < CurrentStrings	' for ByteStrings writing
							Decodebuffer = BinReader.ReadBytes(1)
							O = O + 1
							PBarIn.Value = O
							Dim dummy As String = Encodemake1byte(Hex(Decodebuffer(0)))
							Binread.Append(dummy)
							Binread.Append(" ")
							collector += 1
						End While
						Decodebuffer = BinReader.ReadBytes(2)
						O = O + 2
						PBarIn.Value = O
						chara = Encodemake1byte(Hex(Decodebuffer(0)))
						charb = Encodemake1byte(Hex(Decodebuffer(1)))
						Binread.Append(chara)
						Binread.Append(charb)
						Binread.Append(" ")

					End While
					O = 0
			End Select
			BinReader.Close()
			BinReaderclose = 0

            ' TrimEnd drops the trailing space and line break left by the last Append.
            TextBoxbin.Text = Binread.ToString.TrimEnd
            ' Cloud mode needs no pb file, so the bin file is its last input and Merge opens
            ' instead of the pb button.
            If Normal.IsChecked = True Then
                Btnpb.IsEnabled = True
            Else
                BtnMerge.IsEnabled = True
            End If

            LBStatus.Content = "Now Click on Open Button in Help File"


        Catch ex As Exception
            If BinReaderclose = 1 Then
                BinReaderclose = 0
                BinReader.Close()
            End If
            LBStatus.Content = "Error!, Try Again"
            MsgBox("Error!, File not Open Successfully")

        End Try
    End Sub

    Private Sub BtnMerge_Click(sender As Object, e As EventArgs) Handles BtnMerge.Click
        Try
            ' Focusing the version box clears it and leaving it empty puts the placeholder back,
            ' while Merge stays on; neither may be written as the version.
            If TextBoxvr.Text = "" Or TextBoxvr.Text = "Enter Version Here" Then
                LBStatus.Content = "Please Enter Version Number First"
                Exit Sub
            End If
            SaveFileDialog1.Filter = "UCPK Files|*.PK"
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.ShowDialog()
            If SaveFileDialog1.FileName = "" Or SaveFileDialog1.FileName = "SaveFileDialog1" Then
                LBStatus.Content = "File not Selected"
                Exit Sub
            End If
            ' Any existing file of that name is deleted first, so OpenOrCreate always starts from
            ' an empty file and no old bytes remain past the new end.
            Dim tfs As String = SaveFileDialog1.FileName
            If File.Exists(SaveFileDialog1.FileName) Then
                File.Delete(SaveFileDialog1.FileName)
            End If
            binwriter = New BinaryWriter(New FileStream(tfs, FileMode.OpenOrCreate))
            Binwriterclose = 1
            ' BinaryWriter.Write(String) writes a 7-bit-encoded UTF-8 byte count before the text.
            ' For a version under 128 bytes that count is one byte, so together with the zero
            ' written here it reads as a two-byte big-endian length. For example, "1.0" is written
            ' as 00 03 31 2E 30.
            If TextBoxvr.Text.Length < 256 Then
                binwriter.Write(Convert.ToByte("00"))
            End If

            binwriter.Write(TextBoxvr.Text)
            ' After the version come two zero bytes, a mode byte (00 for Normal, 01 for Cloud) and
            ' three more zero bytes, giving the same header layout in both modes.
            binwriter.Write(Convert.ToByte("00"))
            binwriter.Write(Convert.ToByte("00"))

            If Normal.IsChecked = True Then
                binwriter.Write(Convert.ToByte("00"))
            Else
                binwriter.Write(Convert.ToByte("01"))
            End If
            binwriter.Write(Convert.ToByte("00"))
            binwriter.Write(Convert.ToByte("00"))
            binwriter.Write(Convert.ToByte("00"))

            ' Writing bk , pb file
            Dim counter As Integer = 0
            Dim dummy As Byte = 0

            ' Normal mode writes two length-prefixed sections, pb and then bk, separated by 00 00.
            ' Cloud mode writes neither and goes straight to the separator and the bin section.
            If Normal.IsChecked = True Then
                ' writing pb file
                BinReader = New BinaryReader(New FileStream(PbFileSave, FileMode.Open, FileAccess.Read))
                BinReaderclose = 1
                ' The stream length becomes hex, is padded to four digits and is split into two
                ' bytes, high byte first. For example, 300 bytes gives "12C", then "012C", then 01
                ' 2C. A two-byte prefix holds at most FFFF (65535), so CUShort throws on a longer
                ' file and the merge ends in the catch instead of writing a wrong prefix.
                Strings = Encodemake2byte(Hex(CUShort(BinReader.BaseStream.Length)))
                Dim A As Integer = Integer.Parse(Strings.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                Dim B As Integer = Integer.Parse(Strings.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)

                binwriter.Write(Convert.ToByte(A))
                binwriter.Write(Convert.ToByte(B))

                ' Bytes are copied one at a time until the counter reaches the stream length; the
                ' bk and bin sections below use the same loop.
                While counter <> BinReader.BaseStream.Length
                    dummy = BinReader.ReadByte()
                    binwriter.Write(dummy)
                    counter += 1
                End While
                BinReader.Close()
                BinReaderclose = 0

                binwriter.Write(Convert.ToByte("00"))
                binwriter.Write(Convert.ToByte("00"))

                ' writing bk file
                BinReader = New BinaryReader(New FileStream(BkFileSave, FileMode.Open, FileAccess.Read))
                BinReaderclose = 1
                Strings = Encodemake2byte(Hex(CUShort(BinReader.BaseStream.Length)))
                A = Integer.Parse(Strings.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                B = Integer.Parse(Strings.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)

                binwriter.Write(Convert.ToByte(A))
                binwriter.Write(Convert.ToByte(B))
                counter = 0
                dummy = 0
                While counter <> BinReader.BaseStream.Length
                    dummy = BinReader.ReadByte()
                    binwriter.Write(dummy)
                    counter += 1
                End While
                BinReader.Close()
                BinReaderclose = 0

            End If


            ' These two zero bytes come before the bin section in both modes.
            binwriter.Write(Convert.ToByte("00"))
            binwriter.Write(Convert.ToByte("00"))

            ' writing bin File
            BinReader = New BinaryReader(New FileStream(BinFileSave, FileMode.Open, FileAccess.Read))
            BinReaderclose = 1
            ' The bin length goes through the same CUShort conversion and hex split as the pb
            ' prefix, so a bin file over 65535 bytes also ends the merge in the Catch.
            Strings = Encodemake2byte(Hex(CUShort(BinReader.BaseStream.Length)))
            Dim W As Integer = Integer.Parse(Strings.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
            Dim Z As Integer = Integer.Parse(Strings.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)

            binwriter.Write(Convert.ToByte(W))
            binwriter.Write(Convert.ToByte(Z))

            counter = 0
            dummy = 0

            While counter <> BinReader.BaseStream.Length
                dummy = BinReader.ReadByte()
                binwriter.Write(dummy)
                counter += 1
            End While
            BinReader.Close()
            BinReaderclose = 0


            ' Closing the writer flushes its buffered output, so success is reported only after
            ' every section has been written out.
            binwriter.Close()
            Binwriterclose = 0
            System.Windows.Forms.MessageBox.Show("pk File Created (Merged) Successfully")
            LBStatus.Content = "pk File Created (Merged) Successfully"


        Catch ex As Exception
            ' A failure partway through leaves the output file in place, holding whatever was
            ' written before the failure; only the open handles are closed here.
            If BinReaderclose = 1 Then
                BinReaderclose = 0
                BinReader.Close()
            End If
            If Binwriterclose = 1 Then
                Binwriterclose = 0
                binwriter.Close()
            End If
            LBStatus.Content = "Error!, pk File not Created (Merged), Try Again"
            MsgBox("Error!, pk File not Merged Successfully")
        End Try
    End Sub

	Private Sub TextBoxvr_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxvr.TextChanged

		' The first TextChanged after LoadTab is swallowed and loadbool is cleared, so the
		' placeholder text does not enable buttons. Later, the placeholder counts as an empty box.
		If Not loadbool = True Then	' if Not loadbool
			If TextBoxvr.Text = "" Or TextBoxvr.Text = "Enter Version Here" Then
				TextBoxvr.Foreground = Windows.Media.Brushes.Red
				TextBoxvr.FontWeight = Windows.FontWeights.Bold
				If Normal.IsChecked = True Then
					BtnBK.IsEnabled = False
				Else
					BtnBin.IsEnabled = False
				End If
			Else
				' While StartCount is still 0, an accepted edit only increments it, so the very
				' first character typed enables nothing and the buttons come on from the next
				' change.
				If StartCount <> 0 Then
					TextBoxvr.Foreground = Windows.Media.Brushes.Black
					TextBoxvr.FontWeight = Windows.FontWeights.Normal
					If Normal.IsChecked = True Then
						If Not BtnBK.IsEnabled = True Then
							BtnBK.IsEnabled = True
						End If
					Else
						If Not BtnBin.IsEnabled = True Then
							BtnBin.IsEnabled = True
						End If
					End If

					LBStatus.Content = "Now Click on Open Button in BookMark"
				End If

				StartCount = StartCount + 1
			End If
		Else
			loadbool = False
		End If


	End Sub

	''' <summary>
	''' Every focus clears the box, so returning to it wipes a typed version. The resulting
	''' TextChanged with empty text turns BK (Normal) or Bin (Cloud) off again.
	''' </summary>
	Private Sub TextBoxvr_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TextBoxvr.GotFocus
		TextBoxvr.Text = ""
		TextBoxvr.Foreground = Windows.Media.Brushes.Black
		TextBoxvr.FontWeight = Windows.FontWeights.Normal
		If Btnpb.IsEnabled = True Then
			BtnBK.IsEnabled = False

		End If
	End Sub

	''' <summary>
	''' Left-pads a Hex() result with zeros to four digits, so "12C" becomes "012C"; input of four
	''' or more characters comes back unchanged. Merge's Substring splits need exactly four digits,
	''' which its CUShort conversion ensures.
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
	''' Left-pads a Hex() result to two digits for a one-byte value, so "A" becomes "0A"; longer
	''' input is returned unchanged.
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
	''' Switching to Normal with a real version keeps that version and reopens the bookmark step.
	''' With an empty or placeholder version, every step is locked and all previews are cleared.
	''' </summary>
	Private Sub Normal_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Normal.Checked
		If Not TextBoxvr.Text = "" Then
			If Not TextBoxvr.Text = "Enter Version Here" Then
				BtnBK.IsEnabled = True
				' Clearing these removes the N/A text that Cloud mode puts in them, so the
				' bookmark file has to be opened again.
				TextBoxbk.Text = ""
				TextBoxadd.Text = ""
				' The Bin button stays available only if a bin preview already exists.
				If TextBoxbin.Text = "" Then
					BtnBin.IsEnabled = False
				End If
				If BtnBin.IsEnabled = True Then
					If TextBoxadd.Text = "" Or TextBoxbk.Text = "" Then
						Btnpb.IsEnabled = False
						BtnMerge.IsEnabled = False
					Else
						Btnpb.IsEnabled = True
						BtnMerge.IsEnabled = False
					End If
				End If
			Else
				Btnpb.IsEnabled = False
				BtnBin.IsEnabled = False
				BtnBK.IsEnabled = False
				BtnMerge.IsEnabled = False
				TextBoxbin.Text = ""
				TextBoxbk.Text = ""
				TextBoxadd.Text = ""
				TextBoxpb.Text = ""
				TextBoxvr.Foreground = Windows.Media.Brushes.Red
				TextBoxvr.FontWeight = Windows.FontWeights.Bold
				TextBoxvr.Text = "Enter Version Here"

			End If
		Else
			Btnpb.IsEnabled = False
			BtnBin.IsEnabled = False
			BtnBK.IsEnabled = False
			BtnMerge.IsEnabled = False
			TextBoxbin.Text = ""
			TextBoxbk.Text = ""
			TextBoxadd.Text = ""
			TextBoxpb.Text = ""
			TextBoxvr.Foreground = Windows.Media.Brushes.Red
			TextBoxvr.FontWeight = Windows.FontWeights.Bold
			TextBoxvr.Text = "Enter Version Here"

		End If
	End Sub

    ''' <summary>
    ''' Cloud mode has no bookmark or pb input, so those boxes show N/A. With a real version only
    ''' the Bin button is enabled, because Merge then writes just the header and the bin section.
    ''' </summary>
    Private Sub Cloud_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles Cloud.Checked
        TextBoxbk.Text = "*** N/A ***"
        TextBoxadd.Text = "*** N/A ***"

        If Not TextBoxvr.Text = "" Then
            If Not TextBoxvr.Text = "Enter Version Here" Then
                BtnBin.IsEnabled = True
                BtnBK.IsEnabled = False
                Btnpb.IsEnabled = False
                TextBoxbk.Text = "*** N/A ***"
                TextBoxadd.Text = "*** N/A ***"
                TextBoxpb.Text = ""
                BPic.Source = New System.Windows.Media.Imaging.BitmapImage(New System.Uri("/UCBinDecoder;component/Images/NoImage.png", UriKind.Relative))
            Else
                Btnpb.IsEnabled = False
                BtnBin.IsEnabled = False
                BtnBK.IsEnabled = False
                TextBoxbk.Text = "*** N/A ***"
                TextBoxadd.Text = "*** N/A ***"
                TextBoxpb.Text = ""
                TextBoxvr.Foreground = Windows.Media.Brushes.Red
                TextBoxvr.FontWeight = Windows.FontWeights.Bold
                TextBoxvr.Text = "Enter Version Here"
                BPic.Source = New System.Windows.Media.Imaging.BitmapImage(New System.Uri("/UCBinDecoder;component/Images/NoImage.png", UriKind.Relative))

            End If
        Else
            Btnpb.IsEnabled = False
            BtnBin.IsEnabled = False
            BtnBK.IsEnabled = False
            TextBoxbk.Text = "*** N/A ***"
            TextBoxadd.Text = "*** N/A ***"
            TextBoxpb.Text = ""
            TextBoxvr.Foreground = Windows.Media.Brushes.Red
            TextBoxvr.FontWeight = Windows.FontWeights.Bold
            TextBoxvr.Text = "Enter Version Here"
            BPic.Source = New System.Windows.Media.Imaging.BitmapImage(New System.Uri("/UCBinDecoder;component/Images/NoImage.png", UriKind.Relative))

        End If
    End Sub
    ''' <summary>
    ''' Puts back the red bold placeholder when the box is left empty; TextChanged and Merge treat
    ''' that text as no version.
    ''' </summary>
    Private Sub TextBoxvr_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TextBoxvr.LostFocus
        If TextBoxvr.Text = "" Then
            TextBoxvr.Foreground = Windows.Media.Brushes.Red
            TextBoxvr.FontWeight = Windows.FontWeights.Bold
            TextBoxvr.Text = "Enter Version Here"
        End If
    End Sub

End Class
