' Edits three kinds of files in one window, with radio buttons choosing the mode: text in pb, HTML
' or plain files, key values in a manifest, and the name and company inside a binary theme file.
' Each mode pairs an open handler with a save handler. The open handler parses the file into
' controls and fields, and the save handler rebuilds the file from them, so a save depends on the
' state left by the last successful open. The mode handlers clear the other modes' controls and
' disable their save buttons, so a save cannot write parts left over from another file. Manifest
' lines are kept as read and shown in up to four slots plus a delete-confirm box. The preview and
' the save both rebuild lines by matching the slot labels.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Media.Imaging

Public Partial Class Editors

    ''' <summary>
    ''' Every handler shares one open dialog and one save dialog. Each handler sets the filter and
    ''' clears FileName before showing the dialog, so an empty FileName afterwards means the user
    ''' cancelled.
    ''' </summary>
    Dim OpenFileDialog1 As New OpenFileDialog()
    Dim SaveFileDialog1 As New SaveFileDialog()
    Dim txtReader As StreamReader
    ''' <summary>
    ''' Set to 1 once txtReader is opened, so the manifest catch block knows there is a reader to
    ''' close.
    ''' </summary>
    Dim txtReaderclose As Integer = 0
    Dim BinReader1 As BinaryReader
    Dim BinReader2 As BinaryReader
    Dim PBStrString As String
    ''' <summary>
    ''' Path of the pb/HTML/text file opened last. The CN and EN handlers reload it when it is not
    ''' empty, and the mode and HTML handlers clear it to stop that reload.
    ''' </summary>
    Dim PBopenFile As String
    Dim PBstring As New StringBuilder()
    Dim PVStrings As New ArrayList()
    Dim Savearray As New ArrayList()
    Dim SaveDecodeFile As StreamWriter
    Dim BinReader As BinaryReader
    Dim binwriter As BinaryWriter
    ''' <summary>
    ''' Company name, built one character per byte in ThmOpen_Click.
    ''' </summary>
    Dim CompName As String = ""
    Dim InPB() As Byte
    Dim OutPB() As Byte
    ''' <summary>
    ''' Holds each two-byte length while a theme is read. After a successful read it holds the bytes
    ''' that follow the picture, which ThmSave_Click writes back unchanged.
    ''' </summary>
    Dim Resbuffer() As Byte
    ''' <summary>
    ''' Shared line buffer: it holds the text last read by LoadPB and the current manifest line in
    ''' the read, preview and save loops.
    ''' </summary>
    Dim Encoderead As String
    Dim MFopenFile As String
    ''' <summary>
    ''' Preview text, rebuilt from MFStrings on each slot edit.
    ''' </summary>
    Dim MFstring As New StringBuilder()
    ''' <summary>
    ''' Manifest lines exactly as read, without line ends. The preview and the save rebuild the file
    ''' from these, putting in slot values only for the recognised keys.
    ''' </summary>
    Dim MFStrings As New ArrayList()
    Dim pbtab As New DataTable()
    ''' <summary>
    ''' Set once a theme file reader is open, so the theme catch blocks close it.
    ''' </summary>
    Dim BinReaderclose As Integer = 0
    ''' <summary>
    ''' Is 1 while the plain StreamWriter is open in PBSave_Click or MFSave_Click and is reset to 0
    ''' after closing, so a catch closes the writer only when it was created.
    ''' </summary>
    Dim SaveDecodeFileclose As Integer = 0
    Dim ThemeName As String = ""
    ''' <summary>
    ''' Theme parts that ThmOpen_Click captures and ThmSave_Click writes back: the block after the
    ''' company, the picture bytes and, in Tbuffer, the 12-byte header.
    ''' </summary>
    Dim LocletsName() As Byte
    Dim PicBufferSize() As Byte
    Dim Tbuffer() As Byte

    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Puts the window back into its starting state: text mode with pb and CN chosen, the manifest
    ''' and theme panels hidden, and the pb, theme and manifest save buttons disabled. Setting
    ''' IsChecked can raise the Checked handlers below. They clear the same controls again, and for
    ''' CN they reload PBopenFile when it holds a path.
    ''' </summary>
    Private Function LoadTab()
        RBTxt.IsChecked = True
        GBThm.Visibility = Windows.Visibility.Hidden
        RBPB.IsChecked = True
        RBCN.IsChecked = True
        'Textbox Txt file
        PBSave.IsEnabled = False
        PBTextBox.Text = ""
        PBstring.Remove(0, PBstring.Length)
        PVStrings.Clear()
        'Mnifest File
        GDMF.Visibility = Windows.Visibility.Hidden
        HideMF()
        'Theme File
        ThmSave.IsEnabled = False
        ThmPic.Source = New BitmapImage(New Uri("/UCBinDecoder;component/Images/NoImage.png", UriKind.Relative))
        CName.Content = ""
        Tname.Text = ""
        LBtheme.Content = ""
        LBStatus.Content = "Edit pb/HTML/Text file"
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a pb, HTML or text file into PBTextBox. With CN checked, the 0x0A byte and the
    ''' length prefix that PBSave_Click writes are skipped before the rest is shown. The language
    ''' handlers call this again so the same file is re-read under the other rule.
    ''' </summary>
    Private Function LoadPB(Input As String)
        ' The text buffers and the manifest panel are reset first, so a failed read leaves no text
        ' from the previous file in the box.
        Try
            PBTextBox.Text = ""
            PBstring.Remove(0, PBstring.Length)
            PVStrings.Clear()
            HideMF()
            PBStrString = String.Empty
            pbtab = New DataTable()
            Dim dc1 As New DataColumn("Input")
            pbtab.Columns.Add(dc1)
            ' FileShare.None keeps other readers and writers out while the file is read. The
            ' stream is closed through txtReader.Close.
            Dim s As New FileStream(Input, FileMode.Open, FileAccess.Read, FileShare.None)
            txtReaderclose = 1
            ' Encoding.UTF8 is only the default here: a byte order mark at the read position still
            ' selects its own encoding and is not returned as text.
            txtReader = New StreamReader(s, System.Text.Encoding.UTF8)
            txtReaderclose = 1
            If RBCN.IsChecked = True Then
                ' The StreamReader has read nothing yet, so the CN header is skipped as bytes of
                ' the FileStream: the 0x0A byte, then the length prefix, whose bytes from 0x80 up
                ' go on to the next byte.
                s.ReadByte()
                ' Example: a 200-byte body is stored as 0A C8 01. After the 0A, C8 is at least
                ' 0x80, so the loop goes on. Then 01 ends it, and reading starts at the body. End
                ' of file returns -1, which also stops the loop.
                Do While s.ReadByte() >= &H80
                Loop
            End If
            Encoderead = txtReader.ReadToEnd()
            PBstring.Append(Encoderead)
            txtReader.Close()
            ' TrimEnd drops trailing spaces and line breaks, so a later save writes the text
            ' without them. Setting Text runs PBTextBox_TextChanged, which disables saving for
            ' empty text, but the next line enables it for any file that opened.
            PBTextBox.Text = PBstring.ToString.TrimEnd()
            LBStatus.Content = "File Open Sussesfully"
            PBSave.IsEnabled = True
        Catch ex As Exception
            PBstring.AppendLine(Encoderead)
            LBStatus.Content = "Error! File not Opened Properly, Try Again"
            System.Windows.Forms.MessageBox.Show("Error! File not Opened Properly, Try Again")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Chooses the filter from the pb/HTML radio buttons, passes the path to LoadPB and keeps it in
    ''' PBopenFile for the language handlers. LoadPB reports its own read errors, so this catch sees
    ''' only failures around the dialog.
    ''' </summary>
    Private Sub OpenPB_Click(sender As Object, e As EventArgs) Handles OpenPB.Click
        Try
            If RBPB.IsChecked = True Then
                OpenFileDialog1.Filter = "Help Files|*.pb"
            Else
                OpenFileDialog1.Filter = "Html Files|*.html;*.htm|Text Files|*.txt"
            End If
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
            ' FileName was cleared before ShowDialog, so an empty name afterwards means the user
            ' cancelled. The other literal is treated as no selection too.
            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Select File for Editing"
                Exit Sub
            End If
            PBopenFile = OpenFileDialog1.FileName
            LoadPB(PBopenFile)
        Catch ex As Exception
            PBstring.AppendLine(Encoderead)
            LBStatus.Content = "Error! File not Opened Properly, Try Again"
            System.Windows.Forms.MessageBox.Show("Error! File not Opened Properly, Try Again")
        End Try
    End Sub

    ''' <summary>
    ''' Writes PBTextBox to a file in one of two forms, chosen by RBCN: the CN form whose header
    ''' LoadPB skips, or plain UTF-8 text. RBHtml_Checked unchecks RBCN, so HTML and text files take
    ''' the plain branch. The filter always offers pb.
    ''' </summary>
    Private Sub PBSave_Click(sender As Object, e As EventArgs) Handles PBSave.Click
        Try
            SaveFileDialog1.Filter = "Help Files|*.pb"
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.ShowDialog()
            If SaveFileDialog1.FileName = "" Or SaveFileDialog1.FileName = "SaveFileDialog1" Then
                LBStatus.Content = "Saving File Name not Selected"
                Exit Sub
            End If
            If RBCN.IsChecked = True Then
                binwriter = New BinaryWriter(New FileStream(SaveFileDialog1.FileName, FileMode.Create))
                ' CN form: BinaryWriter writes the single byte 0x0A. Write(String) then adds the
                ' UTF-8 byte count as a 7-bit length prefix before the bytes. Example: two ASCII
                ' characters give 0A 02 followed by their two bytes.
                binwriter.Write(Convert.ToByte(&HA))
                binwriter.Write(PBTextBox.Text)
                binwriter.Close()
            Else
                ' FileMode.Create truncates an existing file. Encoding.UTF8 writes a byte order
                ' mark first, which the StreamReader in LoadPB recognises and leaves out of the
                ' text.
                Dim kc As New FileStream(SaveFileDialog1.FileName, FileMode.Create, FileAccess.Write, FileShare.None)
                SaveDecodeFile = New StreamWriter(kc, System.Text.Encoding.UTF8)
                SaveDecodeFileclose = 1
                SaveDecodeFile.Write(PBTextBox.Text)
                SaveDecodeFile.Close()
            End If
            SaveFileDialog1.FileName = ""
            SaveDecodeFileclose = 0
            LBStatus.Content = "Help File Saved Sussesfully"
            MsgBox("Help File Saved Sussesfully")
        Catch ex As Exception
            ' Only the plain branch sets SaveDecodeFileclose, so this cleanup runs only when that
            ' writer was created.
            If SaveDecodeFileclose = 1 Then
                SaveDecodeFile.Close()
                SaveDecodeFile.Dispose()
                binwriter?.Close()
                If BinReaderclose = 1 Then
                    BinReader1?.Close()
                    BinReader2?.Close()
                End If
                SaveFileDialog1.FileName = ""
            End If
            SaveDecodeFileclose = 0
            LBStatus.Content = "Error! File not Saved, Try Again"
            MsgBox("Error! File not Saved Sussesfully")
        End Try
    End Sub

    ''' <summary>
    ''' Parses a theme file laid out as a 12-byte header, then four fields (name, company, a further
    ''' block, picture), then trailing bytes up to the end of the file. Each of the four fields
    ''' starts with a two-byte big-endian length. Posstart tracks the absolute offset so the
    ''' trailing part can be measured. The pieces needed to rebuild the file are left in fields for
    ''' ThmSave_Click, whose button is enabled only when the whole parse succeeds.
    ''' </summary>
    Private Sub ThmOpen_Click(sender As Object, e As EventArgs) Handles ThmOpen.Click
        Try
            OpenFileDialog1.Filter = "Theme Files|*.uct"
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Select Theme File for Renaming"
                Exit Sub
            End If
            ThmSave.IsEnabled = False
            CName.Content = ""
            Tname.Text = ""
            LBtheme.Content = ""
            BinReader = New BinaryReader(New FileStream(OpenFileDialog1.FileName, FileMode.Open, FileAccess.Read))
            BinReaderclose = 1
            BinReader.BaseStream.Seek(0, SeekOrigin.Begin)
            ' The header is kept unparsed in Tbuffer and written back byte for byte.
            Tbuffer = BinReader.ReadBytes(12)
            ' Theme Name
            Dim NP As String = "0"
            Dim Posstart As Long = 12
            Dim fileLength As Long = BinReader.BaseStream.Length
            Dim Pos As Integer = 0
            Dim Length As Integer = 0
            ThemeName = ""
            CompName = ""
            ' The name is a two-byte big-endian length, then that many UTF-8 bytes.
            Resbuffer = BinReader.ReadBytes(2) 'Length of String
            ThemeName = System.Text.Encoding.UTF8.GetString(BinReader.ReadBytes(Resbuffer(0) * 256 + Resbuffer(1)))
            Tname.Text = ThemeName
            'Compname length and get lenth
            BinReader.BaseStream.Seek(12, SeekOrigin.Begin)
            ' ReadBytes returns fewer bytes at end of file instead of throwing. A file cut inside
            ' a length field therefore fails when Resbuffer(1) is indexed, and the catch reports a
            ' format error.
            Resbuffer = BinReader.ReadBytes(2) 'Length of String
            Posstart += 2
            Length = Resbuffer(0) * 256 + Resbuffer(1)
            Posstart += Length
            BinReader.BaseStream.Seek(Posstart, SeekOrigin.Begin)
            'Compname length and get String
            Resbuffer = BinReader.ReadBytes(2) 'Length of String
            Posstart += 2
            Length = Resbuffer(0) * 256 + Resbuffer(1)
            ' Each byte becomes the character with the same code: Hex gives its digits,
            ' Encodemake1byte pads them to two, and ChrW converts the &H string. Example: byte
            ' 0x07 gives "7", then "07", then U+0007. A zero length skips the loop and leaves the
            ' company empty.
            For Pos = 0 To Length - 1 Step 1
                Resbuffer = BinReader.ReadBytes(1)
                Posstart += 1
                NP = Encodemake1byte(Hex(Resbuffer(0)))
                CompName = CompName + ChrW("&H" & NP)
                CName.Content = CompName
            Next
            ' Locints Length and Length String
            Pos = 0
            ' The block after the company is not shown. Its bytes are kept whole in LocletsName so
            ' ThmSave_Click can write them back.
            Resbuffer = BinReader.ReadBytes(2) 'Length of String
            Posstart += 2
            Length = Resbuffer(0) * 256 + Resbuffer(1)
            LocletsName = BinReader.ReadBytes(Length)
            Posstart += Length
            ' Lenth of PicSize String
            Pos = 0
            ' PicBufferSize first holds the two length bytes and is then replaced by the picture
            ' bytes. After that, its Length is the picture length that ThmSave_Click writes.
            PicBufferSize = BinReader.ReadBytes(2)  'Length of String
            Posstart += 2
            Length = PicBufferSize(0) * 256 + PicBufferSize(1)
            Posstart += Length
            ' Picture Size
            PicBufferSize = BinReader.ReadBytes(Length)
            ' The picture bytes are shown in ThmPic through a MemoryStream. The bytes stay in
            ' PicBufferSize for the save.
            Dim mStream As New IO.MemoryStream(PicBufferSize)
            Dim ImgC As New BitmapImage
            ImgC.BeginInit()
            ImgC.StreamSource = mStream
            ImgC.EndInit()
            ThmPic.Source = ImgC
            ' Variable Bytes
            Pos = 0
            ' Posstart now points just past the picture, and is reused to hold the count of
            ' remaining bytes, fileLength minus that offset. Example: a 5000-byte file whose
            ' picture ends at 4200 leaves 800 bytes in Resbuffer.
            BinReader.BaseStream.Seek(Posstart, SeekOrigin.Begin)
            Posstart = fileLength - Posstart
            Resbuffer = BinReader.ReadBytes(Posstart)
            BinReader.Close()
            ThmSave.IsEnabled = True
            LBtheme.Content = Path.GetFileName(OpenFileDialog1.FileName)
            LBStatus.Content = "File Open Sussesfully"
        Catch ex As Exception
            If BinReaderclose = 1 Then
                BinReader.Close()
            End If
            LBStatus.Content = "Error! File not in proper Format or not Opened, Try Again"
            MsgBox("Error! File not in proper Format or not Opened")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds a theme file from the parts kept by ThmOpen_Click, taking the name and company from
    ''' the controls. Its button is enabled only after a full open, so Tbuffer, LocletsName,
    ''' PicBufferSize and Resbuffer are all set when this runs.
    ''' </summary>
    Private Sub ThmSave_Click(sender As Object, e As EventArgs) Handles ThmSave.Click
        Try
            SaveFileDialog1.Filter = "Theme Files|*.uct"
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.ShowDialog()
            If SaveFileDialog1.FileName = "" Or SaveFileDialog1.FileName = "SaveFileDialog1" Then
                LBStatus.Content = "Save File Name not Selected"
                Exit Sub
            End If
            ' The file is deleted first because FileMode.OpenOrCreate does not truncate. Writing a
            ' shorter theme over a longer one would otherwise leave old bytes at the end.
            If File.Exists(SaveFileDialog1.FileName) Then
                File.Delete(SaveFileDialog1.FileName)
            End If
            Dim E1 As String
            Dim E3 As Integer
            Dim E4 As Integer
            Dim L3 As Integer
            Dim L4 As Integer
            binwriter = New BinaryWriter(New FileStream(SaveFileDialog1.FileName, FileMode.OpenOrCreate))
            binwriter.Write(Tbuffer)
            ' The name is written as a two-byte big-endian length of its UTF-8 bytes, then the
            ' bytes. Example: "Blue" becomes 00 04 followed by four bytes.
            Dim NameBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(Tname.Text)
            ' For a name of 65536 bytes or more, the high byte exceeds 255 and CByte throws, so
            ' the catch reports the save as failed.
            binwriter.Write(CByte(NameBytes.Length \ 256))
            binwriter.Write(CByte(NameBytes.Length Mod 256))
            binwriter.Write(NameBytes)
            ' The company goes back as the bytes it was read from, one per character from U+0000
            ' to U+00FF, after the same two-byte length.
            Dim CompBytes As Byte() = System.Text.Encoding.GetEncoding(28591).GetBytes(CStr(CName.Content))
            ' Characters above U+00FF have no byte in this encoding and are replaced by its
            ' fallback, so the company may not read back exactly as typed.
            binwriter.Write(CByte(CompBytes.Length \ 256))
            binwriter.Write(CByte(CompBytes.Length Mod 256))
            binwriter.Write(CompBytes)
            ' Lengths under 256 are written as 0 followed by the length. Larger ones go through
            ' four hex digits. Example: 300 gives Hex "12C", padded to "012C" and written as 0x01
            ' and 0x2C, and 1 * 256 + 44 reads back as 300.
            If LocletsName.Length < 256 Then
                binwriter.Write(CByte(0))
                binwriter.Write(CByte(LocletsName.Length))
            Else
                E1 = Encodemake2byte(Hex(LocletsName.Length))
                E3 = Integer.Parse(E1.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                E4 = Integer.Parse(E1.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)
                binwriter.Write(Convert.ToByte(E3))
                binwriter.Write(Convert.ToByte(E4))
            End If
            For Each b As Byte In LocletsName
                binwriter.Write(b)
            Next
            ' The picture length uses the same two-byte form that ThmOpen_Click read it from.
            If PicBufferSize.Length < 256 Then
                binwriter.Write(CByte(0))
                binwriter.Write(CByte(PicBufferSize.Length))
            Else
                E1 = Encodemake2byte(Hex(PicBufferSize.Length))
                L3 = Integer.Parse(E1.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                L4 = Integer.Parse(E1.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)
                binwriter.Write(Convert.ToByte(L3))
                binwriter.Write(Convert.ToByte(L4))
            End If
            For Each b As Byte In PicBufferSize
                binwriter.Write(b)
            Next
            ' The trailing bytes follow with no length, so the written file ends the way the
            ' opened one did.
            For Each b As Byte In Resbuffer
                binwriter.Write(b)
            Next
            binwriter.Close()
            LBStatus.Content = "File Saved Sussesfully"
        Catch ex As Exception
            If BinReaderclose = 1 Then
                BinReader.Close()
            End If
            LBStatus.Content = "Error! File not Saved, Try Again"
            MsgBox("Error! File not Saved Sussesfully")
        End Try
    End Sub

    ''' <summary>
    ''' Left-pads a hex string with zeros to four digits so ThmSave_Click can split it into two
    ''' bytes. Strings of four or more digits, and an empty string, come back unchanged. Example:
    ''' "12C" becomes "012C".
    ''' </summary>
    Private Function Encodemake2byte(Input As String) As String
        If Input.Length = 1 Then
            Input = "000" & Input
        ElseIf Input.Length = 2 Then
            Input = "00" & Input
        ElseIf Input.Length = 3 Then
            Input = "0" & Input
        Else
            Input = Input
        End If
        Return (Input)
    End Function

    ''' <summary>
    ''' Left-pads a one-digit hex string to two digits, so "7" becomes "07". Other lengths are
    ''' returned as given.
    ''' </summary>
    Private Function Encodemake1byte(Input As String) As String

        If Input.Length = 1 Then
            Input = "0" & Input
        Else
            Input = Input
        End If
        Return (Input)
    End Function

    ''' <summary>
    ''' Reads a manifest line by line into MFStrings and fills the editing slots. Each line with the
    ''' Name, 1, Version or Vendor key takes the next hidden text box and sets that box's label to
    ''' the key, and a Delete-Confirm line fills its own box. Slots are claimed in file order, so
    ''' the same key can fill more than one slot, and a keyed line after the fourth gets none.
    ''' MFSave_Click and the preview later find each slot's value by its label.
    ''' </summary>
    Private Sub MFEdit_Click(sender As Object, e As EventArgs) Handles MFEdit.Click
        Try
            OpenFileDialog1.Filter = "MainFiest Files|*.MF"
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Select Manifest File for Editing"
                Exit Sub
            End If
            LBStatus.Content = "Edit Manifest File"
            MFstring.Remove(0, MFstring.Length)
            MFopenFile = OpenFileDialog1.FileName
            ' StreamReader(path) reads UTF-8 by default and follows a byte order mark.
            txtReader = New StreamReader(MFopenFile)
            ' HideMF runs before the loop because it clears MFStrings, the slot labels and MFSave.
            ' Called after the loop, it would throw away the lines just read.
            HideMF()
            txtReaderclose = 1
            ' Peek returns -1 at end of stream, so every line is read, including a last one
            ' without a line break.
            While txtReader.Peek <> -1
                Encoderead = txtReader.ReadLine()
                MFStrings.Add(Encoderead)
                MFstring.AppendLine(Encoderead)
                If Encoderead.StartsWith("MIDlet-Name:") Then
                    If TextBox1.Visibility = Windows.Visibility.Hidden Then
                        TextBox1.Visibility = Windows.Visibility.Visible
                        ' Replace strips the key and one following space, and the save path cuts
                        ' at the same length. Setting Text can raise TextChanged, which rebuilds
                        ' MFstring from the lines read so far before this slot's label is set, so
                        ' the preview is rebuilt once more when reading ends.
                        TextBox1.Text = Encoderead.Replace("MIDlet-Name: ", "")
                        LB1.Visibility = Windows.Visibility.Visible
                        LB1.Content = "MIDlet-Name:"
                    ElseIf TextBox2.Visibility = Windows.Visibility.Hidden Then
                        TextBox2.Visibility = Windows.Visibility.Visible
                        TextBox2.Text = Encoderead.Replace("MIDlet-Name: ", "")
                        LB2.Visibility = Windows.Visibility.Visible
                        LB2.Content = "MIDlet-Name:"
                    ElseIf TextBox3.Visibility = Windows.Visibility.Hidden Then
                        TextBox3.Visibility = Windows.Visibility.Visible
                        TextBox3.Text = Encoderead.Replace("MIDlet-Name: ", "")
                        LB3.Visibility = Windows.Visibility.Visible
                        LB3.Content = "MIDlet-Name:"
                    ElseIf TextBox4.Visibility = Windows.Visibility.Hidden Then
                        TextBox4.Visibility = Windows.Visibility.Visible
                        TextBox4.Text = Encoderead.Replace("MIDlet-Name: ", "")
                        LB4.Visibility = Windows.Visibility.Visible
                        LB4.Content = "MIDlet-Name:"
                    End If
                ElseIf Encoderead.StartsWith("MIDlet-1:") Then
                    If TextBox1.Visibility = Windows.Visibility.Hidden Then
                        TextBox1.Visibility = Windows.Visibility.Visible
                        TextBox1.Text = Encoderead.Replace("MIDlet-1: ", "")
                        LB1.Visibility = Windows.Visibility.Visible
                        LB1.Content = "MIDlet-1:"
                    ElseIf TextBox2.Visibility = Windows.Visibility.Hidden Then
                        TextBox2.Visibility = Windows.Visibility.Visible
                        TextBox2.Text = Encoderead.Replace("MIDlet-1: ", "")
                        LB2.Visibility = Windows.Visibility.Visible
                        LB2.Content = "MIDlet-1:"
                    ElseIf TextBox3.Visibility = Windows.Visibility.Hidden Then
                        TextBox3.Visibility = Windows.Visibility.Visible
                        TextBox3.Text = Encoderead.Replace("MIDlet-1: ", "")
                        LB3.Visibility = Windows.Visibility.Visible
                        LB3.Content = "MIDlet-1:"
                    ElseIf TextBox4.Visibility = Windows.Visibility.Hidden Then
                        TextBox4.Visibility = Windows.Visibility.Visible
                        TextBox4.Text = Encoderead.Replace("MIDlet-1: ", "")
                        LB4.Visibility = Windows.Visibility.Visible
                        LB4.Content = "MIDlet-1:"
                    End If
                ElseIf Encoderead.StartsWith("MIDlet-Version:") Then
                    If TextBox1.Visibility = Windows.Visibility.Hidden Then
                        TextBox1.Visibility = Windows.Visibility.Visible
                        TextBox1.Text = Encoderead.Replace("MIDlet-Version: ", "")
                        LB1.Visibility = Windows.Visibility.Visible
                        LB1.Content = "MIDlet-Version:"
                    ElseIf TextBox2.Visibility = Windows.Visibility.Hidden Then
                        TextBox2.Visibility = Windows.Visibility.Visible
                        TextBox2.Text = Encoderead.Replace("MIDlet-Version: ", "")
                        LB2.Visibility = Windows.Visibility.Visible
                        LB2.Content = "MIDlet-Version:"
                    ElseIf TextBox3.Visibility = Windows.Visibility.Hidden Then
                        TextBox3.Visibility = Windows.Visibility.Visible
                        TextBox3.Text = Encoderead.Replace("MIDlet-Version: ", "")
                        LB3.Visibility = Windows.Visibility.Visible
                        LB3.Content = "MIDlet-Version:"
                    ElseIf TextBox4.Visibility = Windows.Visibility.Hidden Then
                        TextBox4.Visibility = Windows.Visibility.Visible
                        TextBox4.Text = Encoderead.Replace("MIDlet-Version: ", "")
                        LB4.Visibility = Windows.Visibility.Visible
                        LB4.Content = "MIDlet-Version:"
                    End If
                ElseIf Encoderead.StartsWith("MIDlet-Vendor:") Then
                    If TextBox1.Visibility = Windows.Visibility.Hidden Then
                        TextBox1.Visibility = Windows.Visibility.Visible
                        TextBox1.Text = Encoderead.Replace("MIDlet-Vendor: ", "")
                        LB1.Visibility = Windows.Visibility.Visible
                        LB1.Content = "MIDlet-Vendor:"
                    ElseIf TextBox2.Visibility = Windows.Visibility.Hidden Then
                        TextBox2.Visibility = Windows.Visibility.Visible
                        TextBox2.Text = Encoderead.Replace("MIDlet-Vendor: ", "")
                        LB2.Visibility = Windows.Visibility.Visible
                        LB2.Content = "MIDlet-Vendor:"
                    ElseIf TextBox3.Visibility = Windows.Visibility.Hidden Then
                        TextBox3.Visibility = Windows.Visibility.Visible
                        TextBox3.Text = Encoderead.Replace("MIDlet-Vendor: ", "")
                        LB3.Visibility = Windows.Visibility.Visible
                        LB3.Content = "MIDlet-Vendor:"
                    ElseIf TextBox4.Visibility = Windows.Visibility.Hidden Then
                        TextBox4.Visibility = Windows.Visibility.Visible
                        TextBox4.Text = Encoderead.Replace("MIDlet-Vendor: ", "")
                        LB4.Visibility = Windows.Visibility.Visible
                        LB4.Content = "MIDlet-Vendor:"
                    End If
                ElseIf Encoderead.StartsWith("MIDlet-Delete-Confirm:") Then
                    TextBoxDelete.Visibility = Windows.Visibility.Visible
                    TextBoxDelete.Text = Encoderead.Replace("MIDlet-Delete-Confirm: ", "")
                    LBDelete.Visibility = Windows.Visibility.Visible
                    LBDelete.Text = "MIDlet-Delete-Confirm:"
                End If
                ' The status label is hidden once any line has been read, so for an empty file it
                ' stays visible.
                MFStatus.Visibility = Windows.Visibility.Hidden
            End While
            txtReader.Close()
            TextBoxDelete_TextChanged(Nothing, Nothing)
            LBStatus.Content = "Manifest File Opened Successfuly"
            MFSave.IsEnabled = True
        Catch ex As Exception
            If txtReaderclose = 1 Then
                txtReader.Close()
            End If
            MFStatus.Visibility = Windows.Visibility.Visible
            LBStatus.Content = "Error! File not Opened Properly, Try Again"
            MsgBox("Error! File not Opened Properly")
        End Try
    End Sub

    ''' <summary>
    ''' Writes MFStrings back line by line. Each keyed line is written once for every slot whose
    ''' label holds that key, with that slot's text as the value. All other lines are copied
    ''' unchanged.
    ''' </summary>
    Private Sub MFSave_Click(sender As Object, e As EventArgs) Handles MFSave.Click
        Try
            SaveFileDialog1.Filter = "Manifest Files|*.MF"
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.ShowDialog()
            If SaveFileDialog1.FileName = "" Or SaveFileDialog1.FileName = "SaveFileDialog1" Then
                LBStatus.Content = "File will not Saved, File not Selected"
                Exit Sub
            End If
            If File.Exists(SaveFileDialog1.FileName) Then
                File.Delete(SaveFileDialog1.FileName)
            End If
            ' This writer uses UTF-8 without a byte order mark and ends each line with
            ' Environment.NewLine.
            SaveDecodeFile = New StreamWriter(SaveFileDialog1.FileName)
            SaveDecodeFileclose = 1
            For k As Integer = 0 To MFStrings.Count - 1 Step 1
                Encoderead = MFStrings.Item(k)
                If Encoderead.StartsWith("MIDlet-Name:") Then
                    If LB1.Content = "MIDlet-Name:" Then
                        ' Remove(13) keeps "MIDlet-Name:" and the one character after it. Example:
                        ' "MIDlet-Name: Old" with "New" in the slot becomes "MIDlet-Name: New". A
                        ' line that is only the 12-character key is too short, so Remove throws
                        ' and the save is reported as failed.
                        Encoderead = Encoderead.Remove(13)
                        Encoderead = Encoderead + TextBox1.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                    If LB2.Content = "MIDlet-Name:" Then
                        Encoderead = Encoderead.Remove(13)
                        Encoderead = Encoderead + TextBox2.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                    If LB3.Content = "MIDlet-Name:" Then
                        Encoderead = Encoderead.Remove(13)
                        Encoderead = Encoderead + TextBox3.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                    If LB4.Content = "MIDlet-Name:" Then
                        Encoderead = Encoderead.Remove(13)
                        Encoderead = Encoderead + TextBox4.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                ElseIf Encoderead.StartsWith("MIDlet-Version:") Then
                    ' The other keys cut at their own key-plus-one length: 16 for
                    ' "MIDlet-Version:", 15 for "MIDlet-Vendor:", 10 for "MIDlet-1:" and 23 for
                    ' "MIDlet-Delete-Confirm:".
                    If LB1.Content = "MIDlet-Version:" Then
                        Encoderead = Encoderead.Remove(16)
                        Encoderead = Encoderead + TextBox1.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                    If LB2.Content = "MIDlet-Version:" Then
                        Encoderead = Encoderead.Remove(16)
                        Encoderead = Encoderead + TextBox2.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                    If LB3.Content = "MIDlet-Version:" Then
                        Encoderead = Encoderead.Remove(16)
                        Encoderead = Encoderead + TextBox3.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                    If LB4.Content = "MIDlet-Version:" Then
                        Encoderead = Encoderead.Remove(16)
                        Encoderead = Encoderead + TextBox4.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                ElseIf Encoderead.StartsWith("MIDlet-Vendor:") Then
                    If LB1.Content = "MIDlet-Vendor:" Then
                        Encoderead = Encoderead.Remove(15)
                        Encoderead = Encoderead + TextBox1.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                    If LB2.Content = "MIDlet-Vendor:" Then
                        Encoderead = Encoderead.Remove(15)
                        Encoderead = Encoderead + TextBox2.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                    If LB3.Content = "MIDlet-Vendor:" Then
                        Encoderead = Encoderead.Remove(15)
                        Encoderead = Encoderead + TextBox3.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                    If LB4.Content = "MIDlet-Vendor:" Then
                        Encoderead = Encoderead.Remove(15)
                        Encoderead = Encoderead + TextBox4.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                ElseIf Encoderead.StartsWith("MIDlet-1:") Then
                    If LB1.Content = "MIDlet-1:" Then
                        Encoderead = Encoderead.Remove(10)
                        Encoderead = Encoderead + TextBox1.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                    If LB2.Content = "MIDlet-1:" Then
                        Encoderead = Encoderead.Remove(10)
                        Encoderead = Encoderead + TextBox2.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                    If LB3.Content = "MIDlet-1:" Then
                        Encoderead = Encoderead.Remove(10)
                        Encoderead = Encoderead + TextBox3.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                    If LB4.Content = "MIDlet-1:" Then
                        Encoderead = Encoderead.Remove(10)
                        Encoderead = Encoderead + TextBox4.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                ElseIf Encoderead.StartsWith("MIDlet-Delete-Confirm:") Then
                    If LBDelete.Visibility = Windows.Visibility.Visible Then
                        Encoderead = Encoderead.Remove(23)
                        Encoderead = Encoderead + TextBoxDelete.Text
                        SaveDecodeFile.WriteLine(Encoderead)
                    End If
                Else
                    SaveDecodeFile.WriteLine(Encoderead)
                End If
            Next
            SaveDecodeFile.Close()
            SaveDecodeFile.Dispose()
            SaveFileDialog1.FileName = ""
            SaveDecodeFileclose = 0
            LBStatus.Content = "Manifest File Saved Sussesfully"
            MsgBox("Manifest File Saved Sussesfully")
        Catch ex As Exception
            If SaveDecodeFileclose = 1 Then
                SaveDecodeFile.Close()
                SaveDecodeFile.Dispose()
                SaveFileDialog1.FileName = ""
            End If
            SaveDecodeFileclose = 0
            LBStatus.Content = "Error! File not Saved, Try Again"
            MsgBox("Error! File not Saved Sussesfully")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the manifest panel to its empty state. Clearing the label contents matters as much
    ''' as hiding the labels, because MFSave_Click and the preview choose slots by label text.
    ''' Clearing MFStrings also empties what a save would write.
    ''' </summary>
    Private Function HideMF() As String
        LB1.Visibility = Windows.Visibility.Hidden
        LB2.Visibility = Windows.Visibility.Hidden
        LB3.Visibility = Windows.Visibility.Hidden
        LB4.Visibility = Windows.Visibility.Hidden
        LB1.Content = ""
        LB2.Content = ""
        LB3.Content = ""
        LB4.Content = ""
        LBDelete.Visibility = Windows.Visibility.Hidden
        TextBox1.Visibility = Windows.Visibility.Hidden
        TextBox2.Visibility = Windows.Visibility.Hidden
        TextBox3.Visibility = Windows.Visibility.Hidden
        TextBox4.Visibility = Windows.Visibility.Hidden
        TextBoxDelete.Visibility = Windows.Visibility.Hidden
        MFStatus.Visibility = Windows.Visibility.Visible
        MFSave.IsEnabled = False
        MFStrings.Clear()
        MFstring.Remove(0, MFstring.Length)
        MFPreview.Text = ""
        Return Nothing
    End Function

    ''' <summary>
    ''' Handles edits in all five slot boxes. It rebuilds the preview with the same line rules as
    ''' MFSave_Click, into MFstring instead of a file. MFEdit_Click calls it with Nothing for both
    ''' arguments, which the body allows since it uses neither. With no stored lines, MFPreview is
    ''' left unchanged.
    ''' </summary>
    Private Sub TextBoxDelete_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBox1.TextChanged, TextBox2.TextChanged, TextBox3.TextChanged, TextBox4.TextChanged, TextBoxDelete.TextChanged
        MFstring.Remove(0, MFstring.Length)
        For k As Integer = 0 To MFStrings.Count - 1 Step 1
            Encoderead = MFStrings.Item(k)
            If Encoderead.StartsWith("MIDlet-Name:") Then
                If LB1.Content = "MIDlet-Name:" Then
                    Encoderead = Encoderead.Remove(13)
                    Encoderead = Encoderead + TextBox1.Text
                    MFstring.AppendLine(Encoderead)
                End If
                If LB2.Content = "MIDlet-Name:" Then
                    Encoderead = Encoderead.Remove(13)
                    Encoderead = Encoderead + TextBox2.Text
                    MFstring.AppendLine(Encoderead)
                End If
                If LB3.Content = "MIDlet-Name:" Then
                    Encoderead = Encoderead.Remove(13)
                    Encoderead = Encoderead + TextBox3.Text
                    MFstring.AppendLine(Encoderead)
                End If
                If LB4.Content = "MIDlet-Name:" Then
                    Encoderead = Encoderead.Remove(13)
                    Encoderead = Encoderead + TextBox4.Text
                    MFstring.AppendLine(Encoderead)
                End If
            ElseIf Encoderead.StartsWith("MIDlet-Version:") Then
                If LB1.Content = "MIDlet-Version:" Then
                    Encoderead = Encoderead.Remove(16)
                    Encoderead = Encoderead + TextBox1.Text
                    MFstring.AppendLine(Encoderead)
                End If
                If LB2.Content = "MIDlet-Version:" Then
                    Encoderead = Encoderead.Remove(16)
                    Encoderead = Encoderead + TextBox2.Text
                    MFstring.AppendLine(Encoderead)
                End If
                If LB3.Content = "MIDlet-Version:" Then
                    Encoderead = Encoderead.Remove(16)
                    Encoderead = Encoderead + TextBox3.Text
                    MFstring.AppendLine(Encoderead)
                End If
                If LB4.Content = "MIDlet-Version:" Then
                    Encoderead = Encoderead.Remove(16)
                    Encoderead = Encoderead + TextBox4.Text
                    MFstring.AppendLine(Encoderead)
                End If
            ElseIf Encoderead.StartsWith("MIDlet-Vendor:") Then
                If LB1.Content = "MIDlet-Vendor:" Then
                    Encoderead = Encoderead.Remove(15)
                    Encoderead = Encoderead + TextBox1.Text
                    MFstring.AppendLine(Encoderead)
                End If
                If LB2.Content = "MIDlet-Vendor:" Then
                    Encoderead = Encoderead.Remove(15)
                    Encoderead = Encoderead + TextBox2.Text
                    MFstring.AppendLine(Encoderead)
                End If
                If LB3.Content = "MIDlet-Vendor:" Then
                    Encoderead = Encoderead.Remove(15)
                    Encoderead = Encoderead + TextBox3.Text
                    MFstring.AppendLine(Encoderead)
                End If
                If LB4.Content = "MIDlet-Vendor:" Then
                    Encoderead = Encoderead.Remove(15)
                    Encoderead = Encoderead + TextBox4.Text
                    MFstring.AppendLine(Encoderead)
                End If
            ElseIf Encoderead.StartsWith("MIDlet-1:") Then
                If LB1.Content = "MIDlet-1:" Then
                    Encoderead = Encoderead.Remove(10)
                    Encoderead = Encoderead + TextBox1.Text
                    MFstring.AppendLine(Encoderead)
                End If
                If LB2.Content = "MIDlet-1:" Then
                    Encoderead = Encoderead.Remove(10)
                    Encoderead = Encoderead + TextBox2.Text
                    MFstring.AppendLine(Encoderead)
                End If
                If LB3.Content = "MIDlet-1:" Then
                    Encoderead = Encoderead.Remove(10)
                    Encoderead = Encoderead + TextBox3.Text
                    MFstring.AppendLine(Encoderead)
                End If
                If LB4.Content = "MIDlet-1:" Then
                    Encoderead = Encoderead.Remove(10)
                    Encoderead = Encoderead + TextBox4.Text
                    MFstring.AppendLine(Encoderead)
                End If
            ElseIf Encoderead.StartsWith("MIDlet-Delete-Confirm:") Then
                If LBDelete.Visibility = Windows.Visibility.Visible Then
                    Encoderead = Encoderead.Remove(23)
                    Encoderead = Encoderead + TextBoxDelete.Text
                    MFstring.AppendLine(Encoderead)
                End If
            Else
                MFstring.AppendLine(Encoderead)
            End If
            ' The preview is set after each line, so it ends up showing every line. TrimEnd drops
            ' the last line break.
            MFPreview.Text = MFstring.ToString.TrimEnd()
        Next
    End Sub

    ''' <summary>
    ''' Switches to text mode. The manifest and theme state is cleared, and their save buttons stay
    ''' disabled until their files are opened again. PBopenFile is not cleared here because the
    ''' other two mode handlers clear it.
    ''' </summary>
    Private Sub RBTxt_Checked(sender As Object, e As RoutedEventArgs) Handles RBTxt.Checked
        'PBSave
        LBStatus.Content = "Edit pb/html/Text file"
        GBTextEdit.Visibility = Windows.Visibility.Visible
        PBSave.IsEnabled = False
        PBTextBox.Text = ""
        PBstring.Remove(0, PBstring.Length)
        PVStrings.Clear()
        'MF
        GDMF.Visibility = Windows.Visibility.Hidden
        HideMF()
        'UCT
        GBThm.Visibility = Windows.Visibility.Hidden 'UCT
        ThmSave.IsEnabled = False
        ThmPic.Source = New BitmapImage(New Uri("/UCBinDecoder;component/Images/NoImage.png", UriKind.Relative))
        CName.Content = ""
        Tname.Text = ""
        LBtheme.Content = ""
    End Sub

    ''' <summary>
    ''' Shows the manifest panel and clears the text and theme state. HideMF is not called here
    ''' because the other two mode handlers call it, so the manifest panel is already empty when
    ''' this mode is entered from them.
    ''' </summary>
    Private Sub RBMF_Checked(sender As Object, e As RoutedEventArgs) Handles RBMF.Checked
        LBStatus.Content = "Edit Manifest file"
        'PBSave
        PBopenFile = ""
        GBTextEdit.Visibility = Windows.Visibility.Hidden
        PBSave.IsEnabled = False
        PBTextBox.Text = ""
        PBstring.Remove(0, PBstring.Length)
        PVStrings.Clear()
        'MF
        GDMF.Visibility = Windows.Visibility.Visible
        'UCT
        GBThm.Visibility = Windows.Visibility.Hidden 'UCT
        ThmSave.IsEnabled = False
        ThmPic.Source = New BitmapImage(New Uri("/UCBinDecoder;component/Images/NoImage.png", UriKind.Relative))
        CName.Content = ""
        Tname.Text = ""
        LBtheme.Content = ""
    End Sub

    ''' <summary>
    ''' Shows the theme panel, clears the text and manifest state and resets the theme controls.
    ''' ThmSave stays disabled until ThmOpen_Click parses a file.
    ''' </summary>
    Private Sub RBtheme_Checked(sender As Object, e As RoutedEventArgs) Handles RBtheme.Checked
        GBThm.Visibility = Windows.Visibility.Visible 'UCT
        LBStatus.Content = "Rename UC Browser Theme file"
        'PBSave
        PBopenFile = ""
        GBTextEdit.Visibility = Windows.Visibility.Hidden
        PBSave.IsEnabled = False
        PBTextBox.Text = ""
        PBstring.Remove(0, PBstring.Length)
        PVStrings.Clear()
        'MF
        GDMF.Visibility = Windows.Visibility.Hidden
        HideMF()
        'UCT
        GBThm.Visibility = Windows.Visibility.Visible 'UCT
        ThmSave.IsEnabled = False
        ThmPic.Source = New BitmapImage(New Uri("/UCBinDecoder;component/Images/NoImage.png", UriKind.Relative))
        CName.Content = ""
        Tname.Text = ""
        LBtheme.Content = ""
    End Sub

    ''' <summary>
    ''' Shows the CN/EN choice for pb files and selects CN. If CN was not already checked, this
    ''' raises RBCN_Checked, which reloads PBopenFile when it holds a path. Coming from HTML mode
    ''' the path was cleared, so nothing is reloaded.
    ''' </summary>
    Private Sub RBPB_Checked(sender As Object, e As RoutedEventArgs) Handles RBPB.Checked
        If GroupPB.Visibility = Windows.Visibility.Hidden Then
            GroupPB.Visibility = Windows.Visibility.Visible
            PBopenFile = ""
        End If
        PBTextBox.Text = ""
        RBCN.IsChecked = True
        RBEN.IsChecked = False
        OpenPB.Margin = New Thickness(316, 275, 0, 0)
    End Sub

    ''' <summary>
    ''' Hides the language choice and unchecks both CN and EN, so LoadPB reads from the first byte
    ''' and PBSave_Click writes plain UTF-8. Clearing PBopenFile stops a later CN or EN check from
    ''' reloading an HTML or text file by the pb rules.
    ''' </summary>
    Private Sub RBHtml_Checked(sender As Object, e As RoutedEventArgs) Handles RBHtml.Checked
        If GroupPB.Visibility = Windows.Visibility.Visible Then
            GroupPB.Visibility = Windows.Visibility.Hidden
            RBCN.IsChecked = False
            RBEN.IsChecked = False
        End If
        PBopenFile = ""
        PBTextBox.Text = ""
        OpenPB.Margin = New Thickness(200, 275, 0, 0)
    End Sub

    ''' <summary>
    ''' Keeps the pb save button in step with the text, so an empty box cannot be saved.
    ''' </summary>
    Private Sub PBTextBox_TextChanged(sender As Object, e As TextChangedEventArgs) Handles PBTextBox.TextChanged
        If PBTextBox.Text = "" Then
            PBSave.IsEnabled = False
        Else
            PBSave.IsEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Switching language reloads the open file, since the CN rule skips the header bytes and EN
    ''' does not.
    ''' </summary>
    Private Sub RBCN_Checked(sender As Object, e As RoutedEventArgs) Handles RBCN.Checked
        If PBopenFile <> "" Then
            LoadPB(PBopenFile)
        End If
    End Sub

    ''' <summary>
    ''' LoadPB tests only RBCN, so when it is unchecked the reload reads from the first byte and any
    ''' header bytes appear in the text.
    ''' </summary>
    Private Sub RBEN_Checked(sender As Object, e As RoutedEventArgs) Handles RBEN.Checked
        If PBopenFile <> "" Then
            LoadPB(PBopenFile)
        End If
    End Sub

End Class
