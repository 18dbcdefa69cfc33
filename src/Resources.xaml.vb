' Builds and edits a binary resource file that pairs each line of an input text file with the
' same-numbered line of a translation text file, shown in a two-column grid. In Create mode both
' text files are loaded, Submit pairs them into ResoursePreview, and Save writes that list out. In
' Add mode an existing .res file is first decoded into ResoursePreview, and Submit appends only
' pairs whose input is not already there, asking the user about each duplicate through CheckinRes.
' The file starts with two flag bytes for the input and translation columns (1 for two-byte
' big-endian characters, otherwise one byte per character), followed by records that each hold a
' two-byte big-endian length and the characters of the input, then the same for the translation.
' Saving is possible only after a Submit, because file loads and mode changes disable it and only
' Submit enables it.
Imports System.Windows

Class Resources

    Private OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog
    Private SaveFileDialog1 As New System.Windows.Forms.SaveFileDialog
    Private binwriter As IO.BinaryWriter
    Private BinReader As IO.BinaryReader
    ''' <summary>
    ''' Set by CheckinRes when the user answers No to a duplicate, which makes SubmitBtn stop adding
    ''' lines; SubmitBtn resets it before every line.
    ''' </summary>
    Private ExitTrue As Boolean = False
    ''' <summary>
    ''' Set by CheckinRes when the user answers Yes to a duplicate, which tells SubmitBtn to skip
    ''' only the current pair.
    ''' </summary>
    Private CheckResult As Boolean = False
    Private Resbuffer() As Byte
    ''' <summary>
    ''' Header flags read from the first two bytes of an opened .res file; 1 means the input
    ''' (Bintype1) or translation (Bintype2) strings use two bytes per character, and any other
    ''' value means one byte.
    ''' </summary>
    Private Bintype1, Bintype2 As Integer
    Private Etab As New DataTable
    Private ResTransopenFile As String
    Private ResInopenFile As String
    Private Resread As String
    Private txtReader As IO.StreamReader
    ''' <summary>
    ''' Holds 1 while txtReader has a file open, so the catch blocks close it only when needed.
    ''' </summary>
    Private txtReaderclose As Integer = 0
    ''' <summary>
    ''' Holds one entry per line of the translation file (that line's length as text); SubmitBtn
    ''' compares its Count with ResStringsIn's and loops over that many lines.
    ''' </summary>
    Private ResStringsTrans As New ArrayList
    Private ResstringTrans As New System.Text.StringBuilder
    ''' <summary>
    ''' The working table: each item is a two-element String array with the input at index 0 and the
    ''' translation at index 1. ResOpenFile and SubmitBtn fill it, CheckinRes searches it and
    ''' SaveRes writes it.
    ''' </summary>
    Private ResoursePreview As New ArrayList
    ''' <summary>
    ''' Stays empty because only Clear is called on it (the locals of the same name in ResOpenFile
    ''' and SubmitBtn hide it), so binding the grid to it blanks the table.
    ''' </summary>
    Private TempArray As New ArrayList
    Private ResStringsIn As New ArrayList
    Private ResstringIn As New System.Text.StringBuilder
    Private ResSaveFile As String
    ''' <summary>
    ''' Counts the characters in the lines of the text file loaded most recently; both load handlers
    ''' reset it.
    ''' </summary>
    Private TotalCharacters As Integer = 0
    ''' <summary>
    ''' Holds 1 while BinReader or binwriter has a file open, so the matching catch block closes it.
    ''' </summary>
    Private BinReaderclose As Integer = 0

    ' Constructors
    Public Sub New()

        ' Main Initialization [Must]
        InitializeComponent()
    End Sub

    'Main Windows Load
    Private Function LoadTab()

        'Initialize Values for each Screen Elements
        OpenRes.Visibility = Visibility.Hidden
        SaveRes.IsEnabled = False
        ' Checking OPNewRes raises its Checked handler when the state changes, and that handler
        ' sets up the Create layout.
        OPNewRes.IsChecked = True
        RBIn16.IsChecked = True
        RBTran16.IsChecked = True
        SubmitBtn.IsEnabled = False
        PBarPrView.Visibility = Visibility.Hidden
        PBarIn2.Visibility = Visibility.Hidden
        PBarIn1.Visibility = Visibility.Hidden
        LBStatus.Content = "Create or Modify Res File"
        ResInFile.Text = ""
        ResTransFile.Text = ""
        DataGridResources.ItemsSource = TempArray
        Return Nothing

    End Function

    'Function to check if Input String is already present in Base Res File
    Private Function CheckinRes(Input As String) As String

        Dim Retchar As String
        Dim InChar As String = Input
        Try

            ' Searches every row of ResoursePreview in order; the first row whose input equals
            ' Input decides the result.
            For Each item In ResoursePreview
                System.Windows.Forms.Application.DoEvents()
                Dim Rfile() As String = item
                Dim s1 As String = Rfile(0)
                Dim s2 As String = Rfile(1)

                If s1 = InChar Then
                    ' The prompt shows the existing pair. Yes marks only this string as skipped,
                    ' while No stops the whole Submit run; both answers leave flags for SubmitBtn
                    ' to act on, and SubmitBtn clears them before each call.
                    Dim Statmsg As MessageBoxResult = MessageBox.Show(String.Format("{0}{2}{5}{1}{3} = {4}{1}{1}Yes     : Countinue Addition with Next String{1}No      : Cancel Addition and Terminate Process", "Input String [", ControlChars.NewLine, InChar, s1, s2, "] already Exist in Res File As :"), "Current String Not Added", MessageBoxButton.YesNo, MessageBoxImage.None)
                    If Statmsg = MessageBoxResult.Yes Then
                        CheckResult = True
                    ElseIf Statmsg = MessageBoxResult.No Then
                        ExitTrue = True
                    End If
                    ' Returns the existing translation, but SubmitBtn ignores the return value and
                    ' reads only the flags.
                    Retchar = s2
                    Return Retchar
                End If

            Next

        Catch ex As Exception
            ' A row that is not a two-element String array lands here; the flags stay unchanged,
            ' so the caller adds the string as new.
            MessageBox.Show("Somthing wrong with this string :" & InChar)
        End Try

        ' When nothing matches, it returns Nothing and leaves both flags False, so the caller adds
        ' the pair.
        Return Nothing

    End Function

    'Function to check Binary Type of Res File
    Private Function ResOpenFile(Input As String) As String

        Try

            BinReader = New IO.BinaryReader(New IO.FileStream(Input, IO.FileMode.Open, IO.FileAccess.Read))
            BinReaderclose = 1
            ' The first two bytes are the header flags. If the file is shorter than that,
            ' ReadBytes returns an empty array, and indexing it throws into the catch below.
            BinReader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
            Resbuffer = BinReader.ReadBytes(1)
            Bintype1 = Resbuffer(0)
            Resbuffer = BinReader.ReadBytes(1)
            Bintype2 = Resbuffer(0)

            Dim e1 As String = "0" 'Character Preset Set to 0
            Dim e2 As String = "0" 'Character Preset Set to 0
            Dim es As String = ""
            Dim i As Integer = 0
            Dim j As Integer = 0
            ' One row per byte of the file, plus the header row, is always enough, because every
            ' record takes at least four bytes for its two length prefixes.
            Dim ResTrans(BinReader.BaseStream.Length, 1) As String
            ResTrans(0, 0) = "Input"
            ResTrans(0, 1) = "Translation"
            Dim k As Integer = 1
            Dim l As Integer = 0

            PBarPrView.Visibility = Visibility.Visible
            ' Progress is measured in bytes consumed (l) against the file length.
            PBarPrView.Maximum = BinReader.BaseStream.Length

            ' PeekChar looks ahead without moving the position and returns -1 at the end of the
            ' stream, so the loop ends after the last record.
            While (BinReader.PeekChar() <> -1)

                System.Windows.Forms.Application.DoEvents()
                PBarPrView.Value = l

                ' Two-byte big-endian character count: bytes 01 2C give 1*256+44 = 300. If the
                ' file ends partway through a record, the returned array is short, and indexing it
                ' throws into the catch.
                Resbuffer = BinReader.ReadBytes(2)
                l = l + 2
                j = (Resbuffer(0) * 256) + Resbuffer(1)

                If Bintype1 = 1 Then 'Opening of String in Bin file is of UTF16 Type
                    For i = 0 To j - 1 Step +1

                        Resbuffer = BinReader.ReadBytes(2)
                        l = l + 2
                        ' Hex drops leading zeros, so each byte is padded to two digits before the
                        ' pair is joined. Bytes 41 05 give "41"&"05" = &H4105, whereas unpadded
                        ' "415" would give &H415.
                        e1 = Encodemake1byte(Hex(Resbuffer(0)))
                        e2 = Encodemake1byte(Hex(Resbuffer(1)))
                        es = es & ChrW(CInt("&H" & e1 & e2))

                    Next
                Else 'Opening of String in Bin file is of UTF8 Type
                    For i = 0 To j - 1 Step +1

                        ' One byte per character, mapped straight to U+0000..U+00FF; for example,
                        ' byte E9 becomes ChrW(&HE9).
                        Resbuffer = BinReader.ReadBytes(1)
                        l = l + 1
                        e1 = Encodemake1byte(Hex(Resbuffer(0)))
                        es = es & ChrW(CInt("&H" & e1))

                    Next
                End If
                ' Row k receives the decoded input; k starts at 1 because row 0 holds the column
                ' headers.
                ResTrans(k, 0) = es
                es = ""
                i = 0

                ' The translation has its own length prefix and is decoded by its own flag,
                ' Bintype2.
                Resbuffer = BinReader.ReadBytes(2)
                l = l + 2
                j = (Resbuffer(0) * 256) + Resbuffer(1)

                If Bintype2 = 1 Then 'Translation String in Bin file is of UTF16 Type
                    For i = 0 To j - 1 Step +1

                        Resbuffer = BinReader.ReadBytes(2)
                        l = l + 2
                        e1 = Encodemake1byte(Hex(Resbuffer(0)))
                        e2 = Encodemake1byte(Hex(Resbuffer(1)))
                        es = es & ChrW(CInt("&H" & e1 & e2))

                    Next
                Else 'Opening of String in Bin file is of UTF8 Type
                    For i = 0 To j - 1 Step +1

                        Resbuffer = BinReader.ReadBytes(1)
                        l = l + 1
                        e1 = Encodemake1byte(Hex(Resbuffer(0)))
                        es = es & ChrW(CInt("&H" & e1))

                    Next
                End If
                ResTrans(k, 1) = es
                es = ""
                i = 0
                k = k + 1

            End While

            BinReader.Close()
            BinReaderclose = 0


            ' Rows 1 to k-1 become separate two-element arrays, leaving out the header row. The
            ' local TempArray is a new array for each row, so every grid row binds to its own
            ' array.
            For l = 1 To k - 1
                Dim TempArray(ResTrans.GetUpperBound(1)) As String
                For d As Integer = 0 To ResTrans.GetUpperBound(1)

                    TempArray(d) = ResTrans(l, d)

                Next
                ResoursePreview.Add(TempArray)
            Next

            ' Columns are created only once per window, and later opens reuse them; the bindings
            ' "[0]" and "[1]" index into each row's array.
            If DataGridResources.Columns.Count < 2 Then
                For d As Integer = 0 To ResTrans.GetUpperBound(1)

                    Dim column1 As New System.Windows.Controls.DataGridTextColumn
                    column1.Header = ResTrans(0, d)
                    column1.Binding = New System.Windows.Data.Binding("[" & d.ToString & "]")
                    column1.ElementStyle = Resources("myElementStyle")
                    DataGridResources.Columns.Add(column1)

                Next
            End If

            LBStatus.Content = "Res File Open Successfully"
            PBarPrView.Visibility = Visibility.Hidden

        Catch ex As Exception
            ' Closes the reader only if it was opened. A failure inside the decode loop adds no
            ' rows, because ResoursePreview is filled only after the loop.
            If BinReaderclose = 1 Then
                BinReader.Close()
                BinReaderclose = 0
            End If

            MessageBox.Show("Error!, Res File not in Right Format")
            LBStatus.Content = "Error!, Res File not in Right Format"
            ResInFile.Text = ""
            ResTransFile.Text = ""
            DataGridResources.ItemsSource = TempArray
            PBarPrView.Visibility = Visibility.Hidden
            PBarIn2.Visibility = Visibility.Hidden
            PBarIn1.Visibility = Visibility.Hidden
        End Try

        Return Nothing

    End Function

    'Function to Open Input File
    Private Sub ResOpenIn_Click(sender As Object, e As RoutedEventArgs) Handles ResOpenIn.Click

        Try

            OpenFileDialog1.Filter = ("txt Files|*.txt")
            ' FileName is cleared first, so a cancelled dialog leaves it empty and the check below
            ' catches it.
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Selection of Input File Cancelled"
                Exit Sub
            End If

            'If Input File Selected new String will be Added after Pressing the Add Button
            If OPAddRes.IsChecked = False Then
                ' In Create mode the loaded table is dropped; in Add mode the rows decoded from
                ' the opened .res file are kept for SubmitBtn to append to.
                ResoursePreview.Clear()
            End If
            ' The per-line list, character count and text are rebuilt from scratch for the newly
            ' chosen file.
            ResStringsIn.Clear()
            TotalCharacters = 0
            ResstringIn.Remove(0, ResstringIn.Length)

            'If New Res File is selected Create Seperate Array
            If OPNewRes.IsChecked = True Then
                DataGridResources.ItemsSource = TempArray
            End If

            ResInopenFile = OpenFileDialog1.FileName
            txtReader = New System.IO.StreamReader(ResInopenFile)
            txtReaderclose = 1
            PBarIn1.Visibility = Visibility.Visible
            Dim ec As Integer = 0
            ' The first pass only counts lines to set the progress bar maximum; the file is then
            ' reopened and read again from the start.
            While (txtReader.Peek <> -1)
                Resread = txtReader.ReadLine
                ec = ec + 1
            End While
            PBarIn1.Maximum = ec
            txtReader.Close()
            txtReaderclose = 0
            txtReader = New System.IO.StreamReader(ResInopenFile)
            txtReaderclose = 1
            ec = 0
            While (txtReader.Peek <> -1)
                System.Windows.Forms.Application.DoEvents()
                Resread = txtReader.ReadLine
                ec = ec + 1
                ' The second pass collects the text and adds one ResStringsIn entry per line, so
                ' its Count equals the file's line count.
                ResstringIn.AppendLine(Resread)
                TotalCharacters = TotalCharacters + Resread.Length
                ResStringsIn.Add(CStr(Resread.Length))
                PBarIn1.Value = ec

            End While
            txtReader.Close()
            txtReaderclose = 0
            ' TrimEnd removes the newline that AppendLine adds after the last line.
            ResInFile.Text = ResstringIn.ToString.TrimEnd

            ' Submit stays disabled until both text boxes hold text; each load checks both, so
            ' whichever file is loaded second enables it.
            If ResTransFile.Text <> "" AndAlso ResInFile.Text <> "" Then
                SubmitBtn.IsEnabled = True
            End If
            ' The grid no longer matches the loaded files, so saving has to wait for the next
            ' Submit.
            SaveRes.IsEnabled = False
            PBarIn1.Visibility = Visibility.Hidden

        Catch ex As Exception

            ' Closes the reader only if it is open. Both text boxes are cleared, so both files
            ' must be loaded again before Submit is enabled.
            If txtReaderclose = 1 Then
                txtReader.Close()
                txtReaderclose = 0
            End If
            MessageBox.Show("Error!, Not a Valid Text File")
            LBStatus.Content = "Error!, Not a Valid Text File"
            ResInFile.Text = ""
            ResTransFile.Text = ""
            DataGridResources.ItemsSource = TempArray
            PBarPrView.Visibility = Visibility.Hidden
            PBarIn2.Visibility = Visibility.Hidden
            PBarIn1.Visibility = Visibility.Hidden
        End Try

    End Sub

    'Function to Open Translation String File
    Private Sub ResOpenTran_Click_1(sender As Object, e As RoutedEventArgs) Handles ResOpenTran.Click
        Try

            OpenFileDialog1.Filter = ("txt Files|*.txt")
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Selection of Translated File Cancelled"
                Exit Sub
            End If
            ' Uses the same two-pass load as ResOpenIn_Click, filling the translation-side list,
            ' text and text box.
            ResStringsTrans.Clear()

            'If Translated File is selected new String will be Added after Pressing the Add Button
            If OPAddRes.IsChecked = False Then
                ResoursePreview.Clear()
            End If

            ' TotalCharacters is shared with the input load, so it reflects only the file loaded
            ' last.
            TotalCharacters = 0
            ResstringTrans.Remove(0, ResstringTrans.Length)

            'If New Res File is selected Create Seperate Array
            If OPNewRes.IsChecked = True Then
                DataGridResources.ItemsSource = TempArray
            End If

            ResTransopenFile = OpenFileDialog1.FileName
            txtReader = New System.IO.StreamReader(ResTransopenFile)
            txtReaderclose = 1
            PBarIn2.Visibility = Visibility.Visible
            Dim ec As Integer = 0
            While (txtReader.Peek <> -1)
                Resread = txtReader.ReadLine
                ec = ec + 1
            End While
            PBarIn2.Maximum = ec
            txtReader.Close()
            txtReaderclose = 0
            ec = 0

            txtReader = New System.IO.StreamReader(ResTransopenFile)
            txtReaderclose = 1
            While (txtReader.Peek <> -1)
                System.Windows.Forms.Application.DoEvents()
                Resread = txtReader.ReadLine
                ec = ec + 1
                ResstringTrans.AppendLine(Resread)
                TotalCharacters = TotalCharacters + Resread.Length
                ResStringsTrans.Add(CStr(Resread.Length))
                PBarIn2.Value = ec
            End While
            txtReader.Close()
            txtReaderclose = 0
            ResTransFile.Text = ResstringTrans.ToString.TrimEnd

            If ResTransFile.Text <> "" AndAlso ResInFile.Text <> "" Then
                SubmitBtn.IsEnabled = True
            End If
            SaveRes.IsEnabled = False
            PBarIn2.Visibility = Visibility.Hidden

        Catch ex As Exception

            If txtReaderclose = 1 Then
                txtReader.Close()
                txtReaderclose = 0
            End If
            MessageBox.Show("Error!, Not a Valid Text File")
            LBStatus.Content = "Error!, Not a Valid Text File"
            ResInFile.Text = ""
            ResTransFile.Text = ""
            DataGridResources.ItemsSource = TempArray
            PBarPrView.Visibility = Visibility.Hidden
            PBarIn2.Visibility = Visibility.Hidden
            PBarIn1.Visibility = Visibility.Hidden

        End Try

    End Sub

    'Function mainly takes input from Input File and Translated File and calls for checking if string present in Base Res File
    Private Sub SubmitBtn_Click_1(sender As Object, e As RoutedEventArgs) Handles SubmitBtn.Click
        Try

            ' Pairs are matched by line number, so both files must have the same number of lines;
            ' for example, 10 input lines and 9 translations stop here.
            If ResStringsTrans.Count <> ResStringsIn.Count Then
                MsgBox("Strings in Input and Translated Files are not Same")
                Exit Sub
            End If

            ' The builder is empty only when the translation file had no lines at all, because
            ' AppendLine adds a newline even for an empty line.
            If ResstringTrans.Length = 0 Then
                MsgBox("No Strings in Input and Translated Files")
                Exit Sub
            End If

            ' Both files are reopened from their saved paths and read again in step.
            Dim file1 As New System.IO.StreamReader(ResInopenFile)
            Dim file2 As New System.IO.StreamReader(ResTransopenFile)
            ' Create builds the table anew, so pairs from an earlier Create are dropped.
            If OPNewRes.IsChecked = True Then
                ResoursePreview.Clear()
            End If

            Dim Rescalc1 As Integer = 0
            Dim ResRowCount As Integer
            ' Leaves room for every input line plus header row 0; rows skipped as duplicates stay
            ' unused at the end.
            Dim ResTrans(ResStringsIn.Count, 1) As String
            ResTrans(0, 0) = "Input"
            ResTrans(0, 1) = "Translation"
            ' Each pass reads one input line and, unless the run stops, exactly one translation
            ' line, which keeps the two readers on the same line number.
            For ej As Integer = 0 To ResStringsTrans.Count - 1 Step +1

                Resread = file1.ReadLine() 'Reading from Input File

                'Initialize Variables
                ExitTrue = False
                CheckResult = False

                'First Check if OPAddRes is check
                If OPAddRes.IsChecked = True Then
                    ' Only Add mode checks against the existing table, and the result comes back
                    ' through ExitTrue and CheckResult.
                    CheckinRes(Resread)
                End If
                If ExitTrue = True Then
                    ' Moving the counter to its last value ends the loop after this pass. The
                    ' current string and the ones after it are not added, so they are counted as
                    ' skipped.
                    Rescalc1 = Rescalc1 + ResStringsTrans.Count - ej
                    ej = ResStringsTrans.Count - 1
                    ExitTrue = False
                    CheckResult = False
                ElseIf CheckResult = False Then
                    ' Rescalc1 counts the lines skipped so far, so accepted pairs fill rows
                    ' without gaps. With 3 lines and the second one (ej = 1) skipped, the first
                    ' goes to row 1 and the third to row 3 - 1 = 2.
                    ResTrans(ej + 1 - Rescalc1, 0) = Resread
                    Resread = file2.ReadLine() 'Reading from Translated File
                    ResTrans(ej + 1 - Rescalc1, 1) = Resread
                Else
                    Rescalc1 = Rescalc1 + 1 ' This instance when string is already in Base Res while Adding
                    file2.ReadLine() 'Skip the Translation of the String already in Base Res

                End If
            Next
            file1.Close()
            file2.Close()

            ' Copies rows 1 up to the line count minus the skipped lines: 3 - 1 = 2 rows in the
            ' example above. After a No at ej = 1 with 3 lines, Rescalc1 is 3 - 1 = 2, so only row
            ' 1 is copied.
            For Ei As Integer = 1 To ResTrans.GetUpperBound(0) - Rescalc1
                Dim TempArray(ResTrans.GetUpperBound(1)) As String
                For ed As Integer = 0 To ResTrans.GetUpperBound(1)
                    TempArray(ed) = ResTrans(Ei, ed)
                Next
                ' In Add mode these rows are appended after the rows from the opened .res file.
                ResoursePreview.Add(TempArray)
            Next

            ResoursePreview.TrimToSize()

            ResRowCount = DataGridResources.Columns.Count
            If ResRowCount < 2 Then
                For ed As Integer = 0 To ResTrans.GetUpperBound(1)

                    Dim column1 As New System.Windows.Controls.DataGridTextColumn
                    column1.Header = ResTrans(0, ed)
                    column1.Binding = New System.Windows.Data.Binding("[" & ed.ToString & "]")
                    column1.ElementStyle = Resources("myElementStyle")
                    DataGridResources.Columns.Add(column1)
                Next
            End If

            ' ToArray gives the grid a new array, so it shows the updated list.
            DataGridResources.ItemsSource = ResoursePreview.ToArray
            DataGridResources.Columns(0).Width = 200
            DataGridResources.Columns(1).Width = 200
            ' Saving is enabled only here, after a completed Submit.
            SaveRes.IsEnabled = True

        Catch ex As Exception
            MessageBox.Show("Error!, Process not Completed, Try Again")
            LBStatus.Content = "Error!, Process not Completed, Try Again"
            PBarPrView.Visibility = Visibility.Hidden
            PBarIn2.Visibility = Visibility.Hidden
            PBarIn1.Visibility = Visibility.Hidden
        End Try

    End Sub

    'Function to Open Res File
    Private Sub OpenRes_Click_1(sender As Object, e As RoutedEventArgs) Handles OpenRes.Click
        Try
            OpenFileDialog1.Filter = ("Res Files|*.res")
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Res File Selection Cancelled"
                Exit Sub
            End If

            'Initialize Variables
            TempArray.Clear()
            ResoursePreview.Clear()
            DataGridResources.ItemsSource = TempArray

            'Call Function to Open and decode the Selected Res File
            ResOpenFile(OpenFileDialog1.FileName)
            DataGridResources.ItemsSource = ResoursePreview
            DataGridResources.Columns(0).Width = 200
            DataGridResources.Columns(1).Width = 200
            ' Opening a .res file enables the text-file groups that OPAddRes_Checked disables.
            GTrans.IsEnabled = True
            GIn.IsEnabled = True

            If ResTransFile.Text <> "" AndAlso ResInFile.Text <> "" Then
                SubmitBtn.IsEnabled = True
            End If

        Catch ex As Exception
            MessageBox.Show("Error!, Res File not in Right Format")
            LBStatus.Content = "Error!, Res File not in Right Format"
            PBarPrView.Visibility = Visibility.Hidden
            PBarIn2.Visibility = Visibility.Hidden
            PBarIn1.Visibility = Visibility.Hidden
        End Try

    End Sub

    'Function to Save Res File
    Private Sub SaveRes_Click_1(sender As Object, e As RoutedEventArgs) Handles SaveRes.Click

        Try

            SaveFileDialog1.Filter = ("Res Files|*.res")
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.ShowDialog()
            If SaveFileDialog1.FileName = "" Or SaveFileDialog1.FileName = "SaveFileDialog1" Then
                LBStatus.Content = "Save File Name not Selected"
                Exit Sub
            End If

            ' OpenOrCreate below does not truncate, so an existing file is deleted first;
            ' otherwise bytes from a longer old file could remain at the end.
            If IO.File.Exists(SaveFileDialog1.FileName) Then
                IO.File.Delete(SaveFileDialog1.FileName)
            End If
            ResSaveFile = SaveFileDialog1.FileName

            ' Big-endian with no byte-order mark: the high byte of each character comes first,
            ' which matches the reader's byte0*256+byte1 join.
            Dim unicode As New System.Text.UnicodeEncoding(True, False)
            Dim latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)

            Dim stucode As String
            binwriter = New IO.BinaryWriter(New IO.FileStream(ResSaveFile, IO.FileMode.OpenOrCreate))
            ' BinReaderclose doubles as the open flag for the writer.
            BinReaderclose = 1
            Dim byts() As Byte 'Holds the Byte array from Input String
            Dim buffer As Byte 'Holds each Byte
            Dim LSB, MSB As Integer
            Dim ResType1, ResType2 As String

            ' Header byte 1 means two-byte input strings and 0 means one-byte; ResOpenFile reads
            ' any value other than 1 as one-byte.
            If RBIn16.IsChecked = True Then
                ResType1 = "UTF16"
                binwriter.Write(CByte(1))
            Else
                ResType1 = "UTF8"
                binwriter.Write(CByte(0))
            End If

            If RBTran16.IsChecked = True Then
                ResType2 = "UTF16"
                binwriter.Write(CByte(1))
            Else
                ResType2 = "UTF8"
                binwriter.Write(CByte(0))
            End If

            MSB = &H0
            LSB = &H0

            For Each item In ResoursePreview
                System.Windows.Forms.Application.DoEvents()
                Dim Rfile() As String = item
                Dim s1 As String = Rfile(0)

                If ResType1 = "UTF16" Then

                    byts = unicode.GetBytes(s1)
                    ' The prefix counts characters, not bytes, so the UTF-16 byte count is halved;
                    ' the reader then reads two bytes for each counted character.
                    stucode = Encodemake2byte(Hex(byts.Length / 2))

                Else

                    ' Latin-1 writes one byte per character, the same U+0000 to U+00FF mapping the
                    ' reader uses, and replaces anything above 255 with "?", so the prefix equals the
                    ' byte count.
                    byts = latin1.GetBytes(s1)
                    stucode = Encodemake2byte(Hex(byts.Length))
                End If
                ' Encodemake2byte pads the hex count to four digits, which are split into a high
                ' and a low byte: 300 gives "12C", padded to "012C", written as 01 then 2C. Two
                ' bytes hold counts up to 65535.
                MSB = Int32.Parse(stucode.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                LSB = Int32.Parse(stucode.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)
                binwriter.Write(Convert.ToByte(MSB))
                binwriter.Write(Convert.ToByte(LSB))

                ' The encoded characters follow their prefix directly, with no terminator.
                For Each buffer In byts
                    binwriter.Write(buffer)
                Next


                ' The translation is written the same way, using its own flag.
                Dim s2 As String = Rfile(1)

                If ResType2 = "UTF16" Then

                    byts = unicode.GetBytes(s2)
                    stucode = Encodemake2byte(Hex(byts.Length / 2))

                Else

                    byts = latin1.GetBytes(s2)
                    stucode = Encodemake2byte(Hex(byts.Length))
                End If
                MSB = Int32.Parse(stucode.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                LSB = Int32.Parse(stucode.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)
                binwriter.Write(Convert.ToByte(MSB))
                binwriter.Write(Convert.ToByte(LSB))

                For Each buffer In byts
                    binwriter.Write(buffer)
                Next

            Next

            ' Closing the writer flushes the buffered bytes to the file.
            binwriter.Close()
            BinReaderclose = 0
            MessageBox.Show("Res File saved Successfully")
            LBStatus.Content = "Res File saved Successfully"

        Catch ex As Exception
            ' The flag is cleared and the writer closed only if the writer was opened.
            If BinReaderclose = 1 Then
                BinReaderclose = 0
                binwriter.Close()
            End If

            MessageBox.Show("Error!, Res File not saved Successfully")
            LBStatus.Content = "Error!, Res File not saved, Try Again"
        End Try
    End Sub


    'Function is called when OPNewRes Radio Button is Checked
    Private Sub OPNewRes_Checked(sender As Object, e As RoutedEventArgs) Handles OPNewRes.Checked
        ' Create layout: both text-file groups are usable, the Open button is hidden and both text
        ' boxes are cleared, so both files must be loaded again before Create is enabled.
        SubmitBtn.Content = "Create"
        GTrans.IsEnabled = True
        GIn.IsEnabled = True
        GPOption.Width = 184
        SaveRes.IsEnabled = False
        SubmitBtn.Margin = New Thickness(94, 3, 0, 0)
        ResInFile.Text = ""
        ResTransFile.Text = ""
        OpenRes.Visibility = Visibility.Hidden
        SubmitBtn.IsEnabled = False
        DataGridResources.ItemsSource = TempArray
    End Sub

    'Function is called when OPAddRes Radio Button is Checked
    Private Sub OPAddRes_Checked(sender As Object, e As RoutedEventArgs) Handles OPAddRes.Checked
        DataGridResources.ItemsSource = TempArray
        SubmitBtn.IsEnabled = False
        SubmitBtn.Content = "Add"
        SaveRes.IsEnabled = False
        SubmitBtn.Margin = New Thickness(177, 3, 0, 0)
        GPOption.Width = 269
        ' The text-file groups stay disabled until OpenRes_Click_1 decodes a .res file and enables
        ' them.
        GTrans.IsEnabled = False
        GIn.IsEnabled = False
        ResInFile.Text = ""
        ResTransFile.Text = ""
        OpenRes.Visibility = Visibility.Visible
    End Sub

    'Below two function are used to convert String to specific Type of Formats
    Private Function Encodemake2byte(Input As String) As String

        ' Left-pads a hex string to four digits, so "5" becomes "0005" and "12C" becomes "012C";
        ' strings of four or more digits are returned unchanged.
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

    Private Function Encodemake1byte(Input As String) As String
        ' Left-pads a byte's hex string to two digits, since Hex gives "5" rather than "05" for
        ' values under 16.
        If Input.Length = 1 Then
            Input = "0" & Input
        Else
            Input = Input
        End If
        Return Input
    End Function

End Class
