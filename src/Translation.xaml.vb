' Loads a binary resource file of input/translation string pairs into memory, then translates a
' chosen text file line by line by exact lookup in those pairs, showing each line and its output
' in a grid. ResourceOpen_Click calls ResOpenFile, which fills ResoursePreview; the text-file
' button is enabled only after that load succeeds. TextFileOpen_Click reads the text file twice,
' once to count lines and once to translate, passing each line to CheckinRes, which updates the
' hit and miss counters and collects misses. The save handlers later write the collected output or
' the misses to disk. Helpers report failure through the shared ExitSub flag, and DoEvents calls
' inside the loops let CancelTrans_Click set CancelBtn while a run is in progress.
Imports System.IO
Imports System.Text.StringBuilder
Imports System.Windows.Media.Effects
Imports System.Windows.Threading.DispatcherTimer
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Class Translation


    ''' <summary>
    ''' Both dialogs are reused by several handlers, so each handler sets or clears FileName before
    ''' showing one; an empty name afterwards is treated as a cancelled selection.
    ''' </summary>
    Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog
    Dim SaveFileDialog1 As New System.Windows.Forms.SaveFileDialog
    Dim binwriter As BinaryWriter
    Dim Binwriterclose As Integer = 0
    ''' <summary>
    ''' Scratch array that ResOpenFile reuses for every ReadBytes call.
    ''' </summary>
    Dim Resbuffer() As Byte

    ''' <summary>
    ''' The first two bytes of the resource file: a value of 1 means input strings (Bintype1) or
    ''' translation strings (Bintype2) are stored as two bytes per character; any other value means
    ''' one byte per character.
    ''' </summary>
    Dim Bintype1 As Integer
    Dim Bintype2 As Integer
    Dim datatab As New System.Data.DataTable
    ''' <summary>
    ''' Each element is a String(1) holding {input, translation}, filled by ResOpenFile and scanned
    ''' by CheckinRes.
    ''' </summary>
    Dim ResoursePreview As New ArrayList
    ''' <summary>
    ''' Grid rows as String(1) {source line, output line}; the grid columns bind to "[0]" and "[1]"
    ''' of each row.
    ''' </summary>
    Dim TransPreview As New ArrayList
    ''' <summary>
    ''' An empty list that is assigned as ItemsSource whenever the grid must be cleared.
    ''' </summary>
    Dim Etab As New ArrayList
    Dim TransopenFile As String
    ''' <summary>
    ''' Set by CancelTrans_Click and checked before each line is translated; every exit path of a
    ''' run resets it to False.
    ''' </summary>
    Dim CancelBtn As Boolean = False
    Dim TransRead As String
    ''' <summary>
    ''' TTransstring collects every output line and NTransstring every untranslated input line; both
    ''' are recreated for each text file and written out by the save handlers.
    ''' </summary>
    Dim TTransstring As Text.StringBuilder
    Dim NTransstring As Text.StringBuilder
    Dim txtReader As StreamReader
    Dim txtReaderclose As Integer = 0
    ''' <summary>
    ''' Holds one entry per processed line, so its Count is the progress bar value.
    ''' </summary>
    Dim TransStrings As New ArrayList
    Dim Transstring As New Text.StringBuilder
    Dim SaveTransFile As StreamWriter
    Dim BinReader As BinaryReader
    ''' <summary>
    ''' Hit and miss counts for the current text file, incremented inside CheckinRes.
    ''' </summary>
    Dim Trans As Integer = 0
    Dim Nottrans As Integer = 0
    ''' <summary>
    ''' Error flag set by the Catch blocks of ResOpenFile and CheckinRes; callers clear it before
    ''' the call and test it afterwards.
    ''' </summary>
    Dim ExitSub As Boolean = False
    ''' <summary>
    ''' These flags are 1 while the matching stream is open, which tells Catch blocks whether there
    ''' is anything to close.
    ''' </summary>
    Dim BinReaderclose As Integer = 0
    Dim SaveTransFileclose As Integer = 0

    ''' <summary>
    ''' Puts the window back in its starting state: no resource, text controls disabled, grid
    ''' emptied, and counters and progress cleared.
    ''' </summary>
    Private Function LoadTab()
        TransopenFile = ""
        ResourceOpen.Content = "No Res"
        LBStatus.Content = "Select Res & Text File for Translation"
        LBTrans.Content = ""
        LBNotTrans.Content = ""
        TextFileOpen.IsEnabled = False
        TextBoxIn.Text = ""
        TextFileSave.IsEnabled = False
        GBTransStatus.Visibility = Windows.Visibility.Hidden
        DataGridTranslation.ItemsSource = Etab
        ResourceOpen.Background = New SolidColorBrush(Colors.Red)
        ProgressBar.Value = 0.0
        Trans = 0
        Nottrans = 0
        TransStrings.Clear()
        PBarIn.Visibility = Windows.Visibility.Hidden
        If Nottrans = 0 Then
            SaveNotTrans.Visibility = Windows.Visibility.Hidden
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Parses the whole resource file. After the two header bytes, each record is a 2-byte length
    ''' and the input characters, then a 2-byte length and the translation characters, repeated
    ''' until end of stream. Results go into ResoursePreview, and failure is reported through
    ''' ExitSub, so the return value is always Nothing.
    ''' </summary>
    Private Function ResOpenFile(ByVal Input As String) As String

        Dim malltext(,) As String
        Dim mdeclintresbuffer As Integer
        Dim mdeclstrresbuffer As String
        Dim mdeclstrresbuffer1 As String
        Dim mdeclstrresbuffer2 As String
        Dim xstr() As String
        Dim mggg As Integer
        Dim mt As Integer
        Dim maxrecord As Integer
        Dim mdata As Integer
        Dim mi As Integer

        Try

            BinReader = New BinaryReader(New FileStream(Input, FileMode.Open, FileAccess.Read))
            BinReaderclose = 1

            BinReader.BaseStream.Seek(0, SeekOrigin.Begin)
            Resbuffer = BinReader.ReadBytes(1) ' Get Resource Type int 1 
            Bintype1 = Resbuffer(0)
            Resbuffer = BinReader.ReadBytes(1) ' Get Resource Type int 2 
            Bintype2 = Resbuffer(0)
            mdeclstrresbuffer = "0"
            mdeclstrresbuffer1 = "0"
            mdeclstrresbuffer2 = ""
            mdeclstrresbuffer = ""
            mdeclintresbuffer = 0

            ' The file length in bytes is an upper bound on the record count, because each record
            ' takes at least four bytes. Row 0 holds column headers and records start at row 1.
            ReDim malltext(BinReader.BaseStream.Length, 1)

            malltext(0, 0) = "Input"
            malltext(0, 1) = "Translation"
            mt = 1
            maxrecord = 0

            PBarIn.Visibility = Windows.Visibility.Visible
            PBarIn.Maximum = BinReader.BaseStream.Length
            ' DoEvents in this loop keeps the window painting and the progress bar, whose Maximum
            ' is the byte length, moving during long files.
            While Not BinReader.PeekChar() = -1
                System.Windows.Forms.Application.DoEvents()
                PBarIn.Value = maxrecord
                Resbuffer = BinReader.ReadBytes(2) ' Get Resource Len Input
                maxrecord = maxrecord + 2
                ' The length is big-endian and counts characters, not bytes: bytes 01 2C give
                ' 1*256+44 = 300 characters. In two-byte mode that means 600 bytes follow.
                mdeclintresbuffer = (Resbuffer(0) * 256) + Resbuffer(1)
                If Bintype1 = 1 Then

                    ' If the file ends mid-record, ReadBytes returns fewer bytes, indexing
                    ' Resbuffer throws, and the Catch marks the file invalid.
                    For mggg = 0 To (mdeclintresbuffer - 1) ' real length of string in Resource file
                        Resbuffer = BinReader.ReadBytes(2)
                        maxrecord = maxrecord + 2
                        ' Each byte becomes a two-digit hex string, high byte first, and the pair
                        ' is parsed as one code unit: bytes 00 41 give "00"+"41", so ChrW(&H0041)
                        ' is "A".
                        mdeclstrresbuffer = Encodemake1byte(Hex(Resbuffer(0)))
                        mdeclstrresbuffer1 = Encodemake1byte(Hex(Resbuffer(1)))
                        mdeclstrresbuffer2 = mdeclstrresbuffer2 & ChrW("&H" & mdeclstrresbuffer & mdeclstrresbuffer1)
                    Next

                Else
                    For mggg = 0 To mdeclintresbuffer - 1 ' real length of string in Resource file
                        Resbuffer = BinReader.ReadBytes(1)
                        maxrecord = maxrecord + 1
                        ' In one-byte mode each byte is used directly as a character code from 0
                        ' to 255; byte 41 hex gives "A".
                        mdeclstrresbuffer = Encodemake1byte(Hex(Resbuffer(0)))
                        mdeclstrresbuffer2 = mdeclstrresbuffer2 & ChrW("&H" & mdeclstrresbuffer)
                    Next
                End If
                malltext(mt, 0) = mdeclstrresbuffer2
                mdeclstrresbuffer2 = ""
                mdeclintresbuffer = 0
                Resbuffer = BinReader.ReadBytes(2) ' Get Resource Len Translation
                maxrecord = maxrecord + 2
                mdeclintresbuffer = (Resbuffer(0) * 256) + Resbuffer(1)
                If Bintype2 = 1 Then

                    For mggg = 0 To (mdeclintresbuffer - 1) ' real length of string in Resource file
                        Resbuffer = BinReader.ReadBytes(2)
                        maxrecord = maxrecord + 2
                        mdeclstrresbuffer = Encodemake1byte(Hex(Resbuffer(0)))
                        mdeclstrresbuffer1 = Encodemake1byte(Hex(Resbuffer(1)))
                        mdeclstrresbuffer2 = mdeclstrresbuffer2 & ChrW("&H" & mdeclstrresbuffer & mdeclstrresbuffer1)
                    Next

                Else
                    For mggg = 0 To mdeclintresbuffer - 1 ' real length of string in Resource file
                        Resbuffer = BinReader.ReadBytes(1)
                        maxrecord = maxrecord + 1
                        mdeclstrresbuffer = Encodemake1byte(Hex(Resbuffer(0)))
                        mdeclstrresbuffer2 = mdeclstrresbuffer2 & ChrW("&H" & mdeclstrresbuffer)
                    Next
                End If
                malltext(mt, 1) = mdeclstrresbuffer2
                mdeclstrresbuffer2 = ""
                mdeclintresbuffer = 0
                mt = mt + 1
            End While
            BinReader.Close()
            ' Copies data rows 1 to mt-1 and skips the header row. ReDim runs inside the loop so
            ' each list entry gets its own array instead of all entries sharing one.
            For mdata = 1 To mt - 1
                ReDim xstr(malltext.GetUpperBound(1))
                For mi = 0 To malltext.GetUpperBound(1)
                    xstr(mi) = malltext(mdata, mi)
                Next
                ResoursePreview.Add(xstr)
            Next
            BinReader.Close()
            BinReaderclose = 0
            PBarIn.Visibility = Windows.Visibility.Hidden

        Catch ex As Exception
            ' The caller checks this flag and stops before enabling the text-file button.
            ExitSub = True
            If BinReaderclose = 1 Then
                BinReader.Close()
                BinReaderclose = 0
            End If
            LBStatus.Content = "Error! Not a Valid Res File"
            LBTrans.Content = "Error!"
            LBNotTrans.Content = "Error!"
            ResourceOpen.Content = "No Res File"
            MessageBox.Show("Error! Not a Valid Res File")
            TextFileOpen.IsEnabled = False
            ResourceOpen.Background = New SolidColorBrush(Colors.Red)
            PBarIn.Visibility = Windows.Visibility.Hidden

        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Linear scan of ResoursePreview with exact string equality, so with duplicate inputs the
    ''' first record loaded wins. On a hit, Trans is incremented and the translation is returned. On
    ''' a miss, Nottrans is incremented, the line is appended to NTransstring and the input is
    ''' returned unchanged. An empty line matches only a record whose input is empty.
    ''' </summary>
    Private Function CheckinRes(ByVal Input As String) As String

        Dim lookinstr As String
        Dim outstr As String
        Dim txtstr() As String
        Dim outstr1 As String

        lookinstr = Input
        Try

            For Each Linfo1 In ResoursePreview
                ' DoEvents here also lets a cancel click reach CancelBtn during a long run.
                System.Windows.Forms.Application.DoEvents()
                txtstr = Linfo1
                outstr = txtstr(0)
                If outstr = lookinstr Then
                    outstr1 = txtstr(1)
                    Trans = Trans + 1
                    Return outstr1
                End If
            Next

            Nottrans = Nottrans + 1
            NTransstring.AppendLine(lookinstr)

        Catch ex As Exception
            ' An exception sets ExitSub and still falls through to return the input, so the caller
            ' must test the flag.
            ExitSub = True

        End Try

        Return lookinstr

    End Function

    ''' <summary>
    ''' Picks and loads a resource file. Only after a successful load does it enable the text-file
    ''' button and mark the resource button green.
    ''' </summary>
    Private Sub ResourceOpen_Click(sender As Object, e As RoutedEventArgs) Handles ResourceOpen.Click
        Try

            OpenFileDialog1.Filter = "Res Files|*.res"
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            ' A cancelled dialog leaves FileName empty because it was cleared before ShowDialog.
            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Res File Selection Cancelled"
                Exit Sub
            End If

            ExitSub = False
            SaveNotTrans.Visibility = Windows.Visibility.Hidden
            TextFileSave.IsEnabled = False
            ' Cleared before loading so the pairs of a previously loaded resource do not remain
            ' mixed in.
            ResoursePreview.Clear()

            ResOpenFile(OpenFileDialog1.FileName)
            If ExitSub Then
                LBStatus.Content = "Error! Not a Valid Res File"
                LBTrans.Content = "Error!"
                LBNotTrans.Content = "Error!"
                MessageBox.Show("Error! Not a Valid Res File")

                Exit Sub
            End If
            DataGridTranslation.ItemsSource = Etab
            TransStrings.Clear()
            LBTrans.Content = ""
            LBNotTrans.Content = ""
            TextBoxIn.Text = ""
            TextFileSave.IsEnabled = False

            ' The button label is the file name after the last backslash, cut at its first dot:
            ' "C:\res\menu.en.res" becomes "menu.en.res", then "menu".
            Dim maa() As String = OpenFileDialog1.FileName.Split("\"c)
            Dim iaa As Integer
            iaa = maa.Length
            Dim oaa As String
            oaa = maa(iaa - 1)
            Dim maa1() As String = oaa.Split("."c)
            ResourceOpen.Content = maa1(0)
            TextFileOpen.IsEnabled = True
            ResourceOpen.Background = New SolidColorBrush(Colors.Green)
            LBStatus.Content = "Select File for Translation"

        Catch ex As Exception
            LBStatus.Content = "Error! Not a Valid Res File"
            LBTrans.Content = "Error!"
            LBNotTrans.Content = "Error!"
            ResourceOpen.Content = "No Res File"
            TextFileOpen.IsEnabled = False
            ResourceOpen.Background = New SolidColorBrush(Colors.Red)
            PBarIn.Visibility = Windows.Visibility.Hidden

        End Try
    End Sub


    ''' <summary>
    ''' Translates a text file against the loaded resource pairs. The first pass counts lines to
    ''' size the array and progress bars; the second pass translates each line, then the grid is
    ''' filled and the save buttons are set from the counts.
    ''' </summary>
    Private Sub TextFileOpen_Click(sender As Object, e As RoutedEventArgs) Handles TextFileOpen.Click

        Try

            OpenFileDialog1.Filter = "TXT Files (*.txt)|*.txt|INI Files (*.ini)|*.ini"
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "File for Translation Selection Cancelled"
                Exit Sub
            End If

            SaveNotTrans.Visibility = Windows.Visibility.Hidden
            DataGridTranslation.ItemsSource = Etab
            TextFileSave.IsEnabled = False
            TransopenFile = OpenFileDialog1.FileName
            TextBoxIn.Text = ""
            DataGridTranslation.ItemsSource = Etab
            Trans = 0
            Nottrans = 0

            TransStrings.Clear()
            TransPreview = New ArrayList
            TTransstring = New Text.StringBuilder
            NTransstring = New Text.StringBuilder

            If SaveTransFileclose = 1 Then
                binwriter = New BinaryWriter(New FileStream(TransopenFile, FileMode.OpenOrCreate))
            End If
            Dim instring As New Text.StringBuilder
            Dim readstring As String
            PBarIn.Visibility = Windows.Visibility.Visible
            Dim maxtransnum As Integer = 0

            txtReader = New StreamReader(TransopenFile)
            ' First pass: fills TextBoxIn and counts lines. Four lines give maxtransnum = 4 and
            ' malltext rows 0 to 4.
            Do While txtReader.Peek <> -1
                System.Windows.Forms.Application.DoEvents()

                readstring = txtReader.ReadLine()
                instring.AppendLine(readstring)
                maxtransnum = maxtransnum + 1

            Loop

            TextBoxIn.Text = instring.ToString.TrimEnd

            PBarIn.Maximum = maxtransnum
            ProgressBar.Maximum = maxtransnum
            Dim malltext(maxtransnum, 1) As String

            malltext(0, 0) = "Input"
            malltext(0, 1) = "Translation"
            txtReader.Close()
            txtReaderclose = 0
            PBarIn.Visibility = Windows.Visibility.Hidden

            LBStatus.Content = "Please Wait, While file Translating"

            Dim mtran As Integer = 1
            Dim intcount As Integer = 0

            ' The file is reopened because the first pass consumed the stream.
            txtReader = New StreamReader(TransopenFile)
            txtReaderclose = 1

            GBTransStatus.Visibility = Windows.Visibility.Visible
            GBResIn.IsEnabled = False

            Do While txtReader.Peek <> -1
                ' The cancel flag is checked before each line, so a cancel takes effect at the
                ' next line and the partial results are discarded.
                If CancelBtn = False Then
                    TransRead = txtReader.ReadLine()
                    malltext(intcount + 1, 0) = TransRead  'Add Input Language Data in malltext Array
                    If TransRead = Nothing Then
                        TransRead = ""
                    End If

                    LBTrIn.Text = TransRead
                    ' Cleared before each call so only a failure on this line aborts the run.
                    ExitSub = False
                    TransRead = CheckinRes(TransRead)
                    If ExitSub Then
                        If txtReaderclose = 1 Then
                            txtReader.Close()
                            txtReaderclose = 0
                        End If
                        TextBoxIn.Text = ""
                        DataGridTranslation.ItemsSource = Etab
                        GBResIn.IsEnabled = True
                        LBTrans.Content = ""
                        LBNotTrans.Content = ""
                        GBTransStatus.Visibility = Windows.Visibility.Hidden
                        LBStatus.Content = "Error! Text File Not Translated"
                        LBTrans.Content = "Error!"
                        LBNotTrans.Content = "Error!"
                        CancelBtn = False
                        Exit Sub
                    End If

                    malltext(intcount + 1, 1) = TransRead
                    If TransRead = Nothing Then
                        TransRead = ""
                    End If
                    LBTrOut.Text = TransRead
                    TTransstring.AppendLine(TransRead)
                    ' The count of entries equals the lines processed, matching
                    ' ProgressBar.Maximum set to the line count.
                    TransStrings.Add(CStr(TransRead.Length))
                    ProgressBar.Value = TransStrings.Count
                    LBTrans.Content = CStr(Trans)
                    LBNotTrans.Content = CStr(Nottrans)

                    intcount = intcount + 1
                Else
                    If txtReaderclose = 1 Then
                        txtReader.Close()
                        txtReaderclose = 0
                    End If
                    GBResIn.IsEnabled = True
                    TextBoxIn.Text = ""
                    DataGridTranslation.ItemsSource = Etab
                    LBTrans.Content = ""
                    LBNotTrans.Content = ""
                    GBTransStatus.Visibility = Windows.Visibility.Hidden
                    LBStatus.Content = "Text Translation Cancel"
                    CancelBtn = False
                    Exit Sub
                End If
            Loop

            txtReader.Close()
            txtReaderclose = 0

            GBTransStatus.Visibility = Windows.Visibility.Hidden

            Dim xstr() As String
            Dim mi As Integer
            ' Builds one grid row per input line from rows 1 to maxtransnum, with a new array for
            ' each row.
            For mtran = 1 To maxtransnum
                ReDim xstr(malltext.GetUpperBound(1))
                For mi = 0 To malltext.GetUpperBound(1)
                    xstr(mi) = malltext(mtran, mi)
                Next
                TransPreview.Add(xstr)
            Next

            ' Columns are created only on the first run; later runs find two columns already
            ' present and reuse them.
            Dim kTransChk As Integer = DataGridTranslation.Columns.Count
            If kTransChk < 2 Then
                For ktab = 0 To malltext.GetUpperBound(1)
                    Dim tc As New Controls.DataGridTextColumn
                    tc.Header = malltext(0, ktab)
                    tc.Binding = New System.Windows.Data.Binding("[" + ktab.ToString() + "]")
                    tc.ElementStyle = DirectCast(Me.Resources("myElementStyle"), Style)
                    DataGridTranslation.Columns.Add(tc)
                Next
            End If

            DataGridTranslation.ItemsSource = TransPreview
            DataGridTranslation.Columns(0).Width = 220
            DataGridTranslation.Columns(1).Width = 220
            datatab.Dispose()

            ' Save is enabled only if at least one line was found. When misses exist, the second
            ' message replaces the first: 8 hits and 2 misses show "8 Strings Transleted and 2
            ' Strings Not Translated". If both counts are zero, the status keeps its "Please Wait"
            ' text.
            If Trans <> 0 Then
                TextFileSave.IsEnabled = True
                LBStatus.Content = "All " + Trans.ToString + " String Transleted"
            End If

            If Nottrans <> 0 Then
                SaveNotTrans.Visibility = Windows.Visibility.Visible
                LBStatus.Content = Trans.ToString + " Strings Transleted and " + Nottrans.ToString + " Strings Not Translated"
            End If

            LBTrans.Content = CStr(Trans)
            LBNotTrans.Content = CStr(Nottrans)
            GBResIn.IsEnabled = True
            CancelBtn = False

        Catch ex As Exception
            ' Restores the controls that the run disabled or hid, so the user can pick another
            ' file.
            If txtReaderclose = 1 Then
                txtReader.Close()
                txtReaderclose = 0
            End If
            GBResIn.IsEnabled = True
            TextBoxIn.Text = ""
            DataGridTranslation.ItemsSource = Etab
            GBResIn.IsEnabled = True
            LBTrans.Content = ""
            LBNotTrans.Content = ""
            GBTransStatus.Visibility = Windows.Visibility.Hidden
            CancelBtn = False
            PBarIn.Visibility = Windows.Visibility.Hidden

            LBTrans.Content = "Error!"
            LBNotTrans.Content = "Error!"
            LBStatus.Content = "Error! Invalid Text File, Try Again"
            MessageBox.Show("Error! Invalid Text File, Try Again")

        End Try
    End Sub

    ''' <summary>
    ''' Writes the untranslated lines, one per line as they were appended. An existing file is
    ''' deleted first, and FileName is cleared afterwards so a later cancelled dialog is still
    ''' detected.
    ''' </summary>
    Private Sub SaveNotTrans_Click(sender As Object, e As RoutedEventArgs) Handles SaveNotTrans.Click
        Try

            SaveFileDialog1.Filter = "txt Files|*.txt"
            SaveFileDialog1.ShowDialog()

            If SaveFileDialog1.FileName = "" Or SaveFileDialog1.FileName = "SaveFileDialog1" Then
                MsgBox("File Name not Selected")
                Exit Sub
            End If

            If File.Exists(SaveFileDialog1.FileName) Then
                File.Delete(SaveFileDialog1.FileName)
            End If

            SaveTransFile = New StreamWriter(SaveFileDialog1.FileName)

            SaveTransFileclose = 1
            SaveTransFile.Write(NTransstring.ToString)
            SaveTransFile.Close()
            SaveTransFile.Dispose()
            SaveFileDialog1.FileName = ""
            SaveTransFileclose = 0
            LBStatus.Content = "Text File Saved Sussesfully"
            MsgBox("Text File Saved Sussesfully")

        Catch ex As Exception
            ' The flag shows whether the writer was opened before the failure and needs closing.
            If SaveTransFileclose = 1 Then
                SaveTransFile.Close()
                SaveTransFile.Dispose()
                SaveFileDialog1.FileName = ""
            End If

            SaveTransFileclose = 0
            LBStatus.Content = "Error! File not Saved, Try Again"
            LBTrans.Content = "Error!"
            LBNotTrans.Content = "Error!"
            MessageBox.Show("Error! File not Saved, Try Again")

        End Try

    End Sub

    ''' <summary>
    ''' Writes the translated text with one output line per input line, in input order; missed lines
    ''' appear unchanged. It replaces an existing file the same way as SaveNotTrans_Click.
    ''' </summary>
    Private Sub TextFileSave_Click(sender As Object, e As RoutedEventArgs) Handles TextFileSave.Click

        Try

            SaveFileDialog1.Filter = "txt Files|*.txt"
            SaveFileDialog1.ShowDialog()

            If SaveFileDialog1.FileName = "" Or SaveFileDialog1.FileName = "SaveFileDialog1" Then
                MsgBox("File Name not Selected")
                Exit Sub
            End If

            If File.Exists(SaveFileDialog1.FileName) Then
                File.Delete(SaveFileDialog1.FileName)
            End If

            SaveTransFile = New StreamWriter(SaveFileDialog1.FileName)

            SaveTransFileclose = 1
            SaveTransFile.Write(TTransstring.ToString)
            SaveTransFile.Close()
            SaveTransFile.Dispose()
            SaveFileDialog1.FileName = ""
            SaveTransFileclose = 0
            LBStatus.Content = "Text File Saved Sussesfully"
            MsgBox("Text File Saved Sussesfully")

        Catch ex As Exception
            If SaveTransFileclose = 1 Then
                SaveTransFile.Close()
                SaveTransFile.Dispose()
                SaveFileDialog1.FileName = ""
            End If

            SaveTransFileclose = 0
            LBStatus.Content = "Error! File not Saved, Try Again"
            LBTrans.Content = "Error!"
            LBNotTrans.Content = "Error!"
            MessageBox.Show("Error! File not Saved, Try Again")

            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Left-pads a hex string to four digits: "41" becomes "0041". Strings of four or more
    ''' characters are returned as they are.
    ''' </summary>
    Private Function Encodemake2byte(ByVal Input As String) As String
        If Input.Length = 1 Then
            Input = "000" & Input
        ElseIf Input.Length = 2 Then
            Input = "00" & Input
        ElseIf Input.Length = 3 Then
            Input = "0" & Input
        Else
            Input = Input
        End If
        Return Input
    End Function

    ''' <summary>
    ''' Left-pads a hex string to two digits: "A" becomes "0A". Hex of a byte never exceeds two
    ''' digits.
    ''' </summary>
    Private Function Encodemake1byte(ByVal Input As String) As String

        If Input.Length = 1 Then
            Input = "0" & Input
        Else
            Input = Input
        End If

        Return Input

    End Function

    ''' <summary>
    ''' Sets the cancel flag only when the user confirms with OK. The translation loop notices it at
    ''' its next line, which is possible because the loops call DoEvents.
    ''' </summary>
    Private Sub CancelTrans_Click(sender As Object, e As RoutedEventArgs) Handles CancelTrans.Click
        Dim x As MessageBoxResult = MessageBox.Show("Really Want to Stop Process, Nothing will Translate", "", MessageBoxButton.OKCancel, MessageBoxImage.Question)
        If (x = MessageBoxResult.OK) Then
            CancelBtn = True
        End If
    End Sub

End Class
