' Loads a Java class file into a WPF editor, shows its header, constant pool and string constants,
' and writes an edited copy back byte for byte. ClassOpenFun reads the file in one forward pass
' and keeps every section as raw bytes in shared buffers (header fields, ConstantPool, interfacec,
' fieldc, MethodC, remainingbuff), while it builds the text views and the StringPreview rows.
' CheckthisClass walks ConstantPool to turn class indexes into names, and CheckthisMethod walks
' MethodC for a two-byte opcode 0x11 (sipush) operand that it shows in LocletBox. ClassSave_Click
' replays the buffers in file order, replacing only the UTF8 entries listed in StringPreview and
' the LocletBox operand, so it depends on a completed load. Text export and import move the string
' rows through a §-separated file, and the folder scan runs the same loader over each class file
' to list the ones that have strings.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Text
Imports System.Windows.Controls.Primitives

Public Class ClassEditor
    ''' <summary>
    ''' The WinForms dialogs are reused by several handlers; each handler blanks FileName or
    ''' SelectedPath before ShowDialog, so an empty value afterwards means the user cancelled rather
    ''' than a path left over from an earlier use.
    ''' </summary>
    Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog
    Dim SaveFileDialog1 As New System.Windows.Forms.SaveFileDialog
    Dim OpenFolderDialog1 As New System.Windows.Forms.FolderBrowserDialog
    Dim txtReader As StreamReader
    ''' <summary>
    ''' txtReaderclose, BinReaderclose, Binwriterclose and SaveDecodeFileclose are set to 1 while
    ''' the matching stream is open and back to 0 once it is closed, so a Catch block can tell
    ''' whether it still has a stream to close.
    ''' </summary>
    Dim txtReaderclose As Integer = 0
    Dim BinReader As BinaryReader
    Dim BinReaderclose As Integer = 0
    ''' <summary>
    ''' Holds the bytes of the last read; the Integer, Float, Long and Double branches of
    ''' ClassOpenFun negate it in place, which leaves the saved output unchanged only because those
    ''' bytes were already copied into ConstantPool.
    ''' </summary>
    Dim Decodebuffer As Byte()
    Dim CurrentStrings As Integer
    Dim BinFileSave As String
    Dim PbFileSave As String
    Dim binwriter As BinaryWriter
    Dim Binwriterclose As Integer = 0
    Dim BkFileSave As String
    Dim SaveDecodeFile As StreamWriter
    Dim SaveDecodeFileclose As Integer = 0
    ''' <summary>
    ''' StringArray holds, as boxed ULong values, the pool index that each String constant points
    ''' at; ClassArray collects the name index of each Class constant in the same way.
    ''' </summary>
    Dim StringArray As New ArrayList()
    Dim ClassArray As New ArrayList()
    Dim SourceFolder As String
    Dim Decodestring As New StringBuilder
    Dim TotalCharacters As Integer
    ''' <summary>
    ''' TagNo1 is Decimal so the eight bytes of a Long or Double constant can be summed without
    ''' overflowing; TagNo is ULong and carries each one- or two-byte field as it is read.
    ''' </summary>
    Dim TagNo1 As Decimal
    Dim TagNo As ULong
    Dim PKOpenFile As String
    ''' <summary>
    ''' Gnread, CPread, Fldread and Mtdread collect, while a file is parsed, the general view text,
    ''' the constant-pool listing, and the per-field and per-method headers.
    ''' </summary>
    Dim Gnread As New StringBuilder
    Dim CPread As New StringBuilder()
    Dim Fldread As New StringBuilder()
    Dim Mtdread As New StringBuilder()
    ''' <summary>
    ''' StringPreview holds one String() {pool index, text} per UTF8 entry that a String constant
    ''' uses, in ascending pool order; it feeds the grid, the text export and Save. ArrayUTF holds
    ''' the same pair for every UTF8 entry in pool order, and CheckthisClass and CheckthisMethod
    ''' look entries up in it.
    ''' </summary>
    Dim StringPreview As New ArrayList()
    Dim ArrayUTF As New ArrayList()
    ''' <summary>
    ''' TempArraypre is only cleared in this code, so binding the grid to it is how the grid is
    ''' emptied while its rows come from an ItemsSource.
    ''' </summary>
    Dim TempArraypre As New ArrayList

    ''' <summary>
    ''' The class file is kept as raw byte sections in read order, from the magic number to
    ''' remainingbuff; ClassSave_Click writes them back in that same order, so each of them must
    ''' have been filled by a completed parse before Save runs.
    ''' </summary>
    Dim Magicbuff As Byte()
    Dim MajorVerbuff As Byte()
    Dim MinorVerbuff As Byte()
    Dim ContantCountbuff As Byte()
    ''' <summary>
    ''' ConstantPool is sized to the whole file length and holds the pool entries' bytes, tags
    ''' included, exactly as they were read; ConstentIndex is the count of valid bytes in it.
    ''' </summary>
    Dim ConstantPool As Byte()
    ''' <summary>
    ''' UTF8buff collects every decoded UTF8 entry, one per line, and UTF8StringOnlybuff only those
    ''' that a String constant uses.
    ''' </summary>
    Dim UTF8buff As New StringBuilder
    Dim UTF8StringOnlybuff As New StringBuilder
    Dim accessbuff As Byte()
    Dim thisclassbuff As Byte()
    Dim superclassbuff As Byte()
    Dim interfaceCountbuff As Byte()
    Dim interfacec As Byte()
    Dim fieldCountbuff As Byte()
    ''' <summary>
    ''' interfacec, fieldc and MethodC are each sized to the bytes left in the file at that point,
    ''' more than their section needs; InterfaceIndex, FieldIndex and MethodIndex count the bytes
    ''' actually stored and are what Save writes.
    ''' </summary>
    Dim fieldc As Byte()
    Dim MethodCountbuff As Byte()
    Dim MethodC As Byte()
    ''' <summary>
    ''' remainingbuff takes everything after the methods, which starts with the class attribute
    ''' count that the general view prints.
    ''' </summary>
    Dim remainingbuff As Byte()
    ''' <summary>
    ''' strgCount counts the UTF8 entries that became string rows, for the "Total UTF8 Strings"
    ''' line.
    ''' </summary>
    Dim strgCount As Integer = 0
    Dim ConstentIndex As Long = 0
    Dim FieldIndex As Long = 0
    Dim MethodIndex As Long = 0
    Dim InterfaceIndex As Long = 0
    ''' <summary>
    ''' UTBool becomes True once a UTF8 entry is parsed and is reset by ClassOpenFun's Catch; the
    ''' views use it to offer import and export, and ClassOpen_Click enables Save only when it is
    ''' True.
    ''' </summary>
    Dim UTBool As Boolean = False
    ''' <summary>
    ''' FileOKBool is set to True as the last step of a successful parse; callers fill the views
    ''' only when it is True.
    ''' </summary>
    Dim FileOKBool As Boolean = False
    ''' <summary>
    ''' getmth records whether CheckthisMethod found one of its listed operands, and decides whether
    ''' the loclet label and box are shown.
    ''' </summary>
    Dim getmth As Boolean = False
    ''' <summary>
    ''' LocletCount is the offset within MethodC of the first of the two operand bytes that
    ''' CheckthisMethod matched; Save writes the LocletBox value at that offset.
    ''' </summary>
    Dim LocletCount As Integer = 0
    ''' <summary>
    ''' While TabLoad is False the next ListItems selection change is ignored; tabUnload is set by
    ''' the Unloaded handler and stops a folder scan at its next file.
    ''' </summary>
    Dim TabLoad As Boolean = False
    Dim tabUnload As Boolean = False
    ''' <summary>
    ''' FilterString marks a scan that keeps only files with a UTF8 entry equal to the SearchBox
    ''' text, and ClassOpenFun sets foundSearch when it meets such an entry.
    ''' </summary>
    Dim FilterString As Boolean = False
    Dim foundSearch As Boolean = False

    ''' <summary>
    ''' Returns the control to its empty state: clears the tree, the search filter, the text views,
    ''' the grid rows and every parsed buffer, disables Save, and hides the import, export and
    ''' progress controls. It always returns Nothing.
    ''' </summary>
    Private Function LoadTab()
        ListItems.Items.Clear()
        FilterCheck.IsChecked = False
        SearchBox.Text = ""
        SearchBox.IsEnabled = False
        TabLoad = False
        PBarIn.Maximum = 0
        strgCount = 0
        PBarIn.Value = 0
        tabUnload = False
        LBStatus.Content = "Select Class File"
        GBClass.Header = "Folder Analysis"
        Decodestring.Remove(0, Decodestring.Length)
        Gnread.Remove(0, Gnread.Length)
        CPread.Remove(0, CPread.Length)
        Fldread.Remove(0, Fldread.Length)
        Mtdread.Remove(0, Mtdread.Length)
        Decodebuffer = Nothing
        StringArray.Clear()
        ClassArray.Clear()
        GN.IsChecked = True
        importbtn.Visibility = Windows.Visibility.Collapsed
        Exportbtn.Visibility = Windows.Visibility.Collapsed


        StringPreview.Clear()
        ArrayUTF.Clear()
        ' The grid gets its rows from an ItemsSource, so it is emptied by rebinding to the empty
        ' TempArraypre rather than by clearing its Items, which WPF does not allow while
        ' ItemsSource is set.
        DGString.ItemsSource = TempArraypre
        PBPre.Text = ""
        DGString.Visibility = Windows.Visibility.Collapsed
        PBPre.Visibility = Windows.Visibility.Visible

        Magicbuff = Nothing
        MajorVerbuff = Nothing
        MinorVerbuff = Nothing
        ContantCountbuff = Nothing
        ConstantPool = Nothing
        UTF8buff.Remove(0, UTF8buff.Length)
        UTF8StringOnlybuff.Remove(0, UTF8StringOnlybuff.Length)
        accessbuff = Nothing
        thisclassbuff = Nothing
        superclassbuff = Nothing
        interfaceCountbuff = Nothing
        interfacec = Nothing
        fieldCountbuff = Nothing
        fieldc = Nothing
        MethodCountbuff = Nothing
        MethodC = Nothing
        remainingbuff = Nothing
        getmth = False
        LocletCount = 0
        ClassSave.IsEnabled = False
        PBarIn.Visibility = Windows.Visibility.Collapsed
        Return Nothing
    End Function
    ''' <summary>
    ''' Asks for a .class file, parses it with ClassOpenFun, and then fills whichever view option is
    ''' checked. Any exception that escapes from here shows an error on the status label and in a
    ''' message box.
    ''' </summary>
    Private Sub ClassOpen_Click(sender As Object, e As System.EventArgs) Handles ClassOpen.Click
        Try
            OpenFileDialog1.Filter = "Class Files|*.class"
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
            ' FileName was blanked just before the dialog opened, so an empty name here means
            ' Cancel.
            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Select Class File for Editing"
                Exit Sub
            Else
                PKOpenFile = OpenFileDialog1.FileName
                ' ClassOpenFun sets FileOKBool and getmth only near its end, so they are cleared
                ' here; otherwise a failed parse would leave the flags of the previous file and
                ' the views below would show stale data.
                FileOKBool = False
                getmth = False
                UTBool = False
                ClassOpenFun(PKOpenFile)

                If FileOKBool = True Then
                    ' The column indexes below work because ClassOpenFun adds the two grid columns
                    ' on the first load before it sets FileOKBool; ToArray hands the grid a new
                    ' array holding the same row arrays.
                    DGString.ItemsSource = StringPreview.ToArray
                    DGString.Columns(0).Width = 75
                    DGString.Columns(1).Width = 310
                    DGString.Columns(0).IsReadOnly = True

                    ' The three view options share one text box and one grid: general and
                    ' constant-pool text go to PBPre, with the loclet label and box shown only
                    ' when getmth is True. The UTBool branch is reached only when neither text
                    ' option is checked, which is the string grid view.
                    If GN.IsChecked = True Then
                        PBPre.Text = Gnread.ToString.TrimEnd()
                        If getmth = True Then
                            LbLoclet.Visibility = Windows.Visibility.Visible
                            LocletBox.Visibility = Windows.Visibility.Visible
                        Else
                            LbLoclet.Visibility = Windows.Visibility.Collapsed
                            LocletBox.Visibility = Windows.Visibility.Collapsed
                        End If
                    ElseIf CP.IsChecked = True Then
                        PBPre.Text = CPread.ToString.TrimEnd()
                        If getmth = True Then
                            LbLoclet.Visibility = Windows.Visibility.Visible
                            LocletBox.Visibility = Windows.Visibility.Visible
                        Else
                            LbLoclet.Visibility = Windows.Visibility.Collapsed
                            LocletBox.Visibility = Windows.Visibility.Collapsed
                        End If
                    ElseIf UTBool = True Then
                        importbtn.Visibility = Windows.Visibility.Visible
                        Exportbtn.Visibility = Windows.Visibility.Visible
                        LbLoclet.Visibility = Windows.Visibility.Collapsed
                        LocletBox.Visibility = Windows.Visibility.Collapsed
                    End If
                End If

                ' ClassOpenFun's Catch resets UTBool, so it is True only after a complete parse
                ' that met at least one UTF8 entry, and only then is Save offered.
                If UTBool = True Then

                    ClassSave.IsEnabled = True
                End If
            End If
        Catch ex As Exception
            LBStatus.Content = "Error!, Class File not Imported Susseccfully, Try Again"
            MsgBox("Error!, Class File not Imported Successfully")
        End Try
    End Sub

    ''' <summary>
    ''' Parses the class file at input in one forward pass, tracking the file offset in strlength,
    ''' and fills every shared buffer and view text that Save and the views use. It resets the
    ''' buffers first, then reads the fixed header, the constant pool, the access flags, this and
    ''' super class, interfaces, fields and methods, and takes the rest as remainingbuff. It then
    ''' asks CheckthisMethod for the loclet operand and builds the grid columns once. Failures are
    ''' caught here, shown in a message box and reported through FileOKBool = False; the return
    ''' value is always Nothing.
    ''' </summary>
    Private Function ClassOpenFun(ByVal input As String) As String
        Dim TagNo2 As Long
        UTBool = False
        Magicbuff = Nothing
        MajorVerbuff = Nothing
        MinorVerbuff = Nothing
        ContantCountbuff = Nothing
        ConstantPool = Nothing
        UTF8buff.Remove(0, UTF8buff.Length)
        UTF8StringOnlybuff.Remove(0, UTF8StringOnlybuff.Length)

        StringArray.Clear()
        accessbuff = Nothing
        thisclassbuff = Nothing
        superclassbuff = Nothing
        interfaceCountbuff = Nothing
        interfacec = Nothing
        fieldCountbuff = Nothing
        fieldc = Nothing
        MethodCountbuff = Nothing
        MethodC = Nothing
        remainingbuff = Nothing
        LocletCount = 0
        LocletBox.Text = ""

        ConstentIndex = 0
        FieldIndex = 0
        MethodIndex = 0
        InterfaceIndex = 0
        Try
            Dim k As Integer
            Dim Temp As String
            Dim i As Integer
            Dim bIndex As Long
            Dim j As Integer
            Dim Strg, FullCount As Integer
            strgCount = 0
            Dim FieldAttrC, MethodCount, MethodAftrC As Integer
            Dim NameINDEX, ClassName, NameInterface As String
            Dim PreviewArray(,) As String
            Dim UTFArray(,) As String

            PBarIn.Visibility = Windows.Visibility.Visible
            ' NameINDEX and Temp are scratch text; in the UTF8 branch NameINDEX ends up holding
            ' the decoded text of the entry.
            NameINDEX = "0"
            Temp = "0"
            i = 0
            TempArraypre.Clear()
            StringPreview.Clear()
            ArrayUTF.Clear()
            DGString.ItemsSource = TempArraypre
            ' strlength is the number of bytes consumed so far, which is the current file offset;
            ' it drives the progress bar and is where each UTF8 read seeks to.
            Dim strlength As Integer = 0
            Gnread.Remove(0, Gnread.Length)
            CPread.Remove(0, CPread.Length)
            Fldread.Remove(0, Fldread.Length)
            Mtdread.Remove(0, Mtdread.Length)

            ' The reader is opened read-only; BinReaderclose = 1 tells the Catch below that it
            ' must be closed if parsing fails.
            BinReader = New BinaryReader(New FileStream(input, FileMode.Open, FileAccess.Read))
            BinReaderclose = 1
            ' The progress bar runs from 0 to the file length and follows strlength as each
            ' section is read.
            PBarIn.Maximum = BinReader.BaseStream.Length
            ' Strg stays 0 for the whole method, so Decodebuffer(Strg) is the first byte of
            ' whatever was just read.
            Strg = 0
            Decodebuffer = BinReader.ReadBytes(4)
            Magicbuff = Decodebuffer
            strlength += 4

            ' The four magic bytes are shown as eight hex digits; Encodemake1byte pads each Hex
            ' result so a byte such as 0x0A prints as "0A" and not "A".
            NameINDEX = Encodemake1byte(Hex(Decodebuffer(Strg)))
            Temp = Encodemake1byte(Hex(Decodebuffer(1)))
            Gnread.Append("Magic Number : ")
            Gnread.Append(NameINDEX)
            Gnread.Append(Temp)
            PBarIn.Value = strlength
            NameINDEX = Encodemake1byte(Hex(Decodebuffer(2)))
            Temp = Encodemake1byte(Hex(Decodebuffer(3)))
            Gnread.Append(NameINDEX)
            Gnread.Append(Temp)
            Gnread.AppendLine()

            Decodebuffer = BinReader.ReadBytes(2)
            strlength += 2
            PBarIn.Value = strlength
            ' Two-byte fields are big-endian: the first byte times 256 plus the second, so bytes
            ' 01 02 give 258.
            TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
            MinorVerbuff = Decodebuffer
            Gnread.Append("Minor Version : ")
            Gnread.Append(TagNo)
            Gnread.AppendLine()

            Decodebuffer = BinReader.ReadBytes(2)
            strlength += 2
            PBarIn.Value = strlength
            TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
            MajorVerbuff = Decodebuffer
            Gnread.Append("Major Version : ")
            Gnread.Append(TagNo)
            Gnread.AppendLine()

            Decodebuffer = BinReader.ReadBytes(2)
            strlength += 2
            PBarIn.Value = strlength
            TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
            ' The pool count stored in the file is one more than the number of slots, so k is the
            ' slot count and the loop reads slots 1 to k; PreviewArray and UTFArray get k+1 rows,
            ' with row 0 used as the header, which is enough for every slot.
            k = (TagNo - 1)
            ContantCountbuff = Decodebuffer
            Gnread.Append("CostantPool Count : ")
            Gnread.Append(k)
            Gnread.AppendLine()
            ReDim PreviewArray((k), 1)
            PreviewArray(0, 0) = "Index"
            PreviewArray(0, 1) = "String"
            ReDim UTFArray((k), 1)
            UTFArray(0, 0) = "Index"
            UTFArray(0, 1) = "String"
            Dim v, k1 As Integer
            v = 1
            k1 = 1
            ' bIndex is the pool index of the entry being read and is printed as its row number in
            ' the constant-pool listing.
            bIndex = 0
            ' ConstantPool is sized to the whole file, which is more than the pool can use;
            ' ConstentIndex marks the part that holds pool bytes.
            ReDim ConstantPool(BinReader.BaseStream.Length)
            ' Each pass reads one tag byte and dispatches on it, and every byte read is appended
            ' to ConstantPool before any decoding so Save can replay the pool unchanged. A tag
            ' without a branch here reads no operand, so the byte after it is taken as the next
            ' tag.
            For i = 0 To k - 1 Step 1

                ' Lets queued window messages be processed between entries, so the window stays
                ' responsive and the progress bar repaints during a long pool.
                System.Windows.Forms.Application.DoEvents()
                bIndex = bIndex + 1
                Decodebuffer = BinReader.ReadBytes(1)

                For Each bt As Byte In Decodebuffer
                    ConstantPool(ConstentIndex) = bt
                    ConstentIndex += 1
                Next
                TagNo = Decodebuffer(Strg)
                strlength += 1


                ' A Class entry (tag 7) has one two-byte name index, which is printed and also
                ' added to ClassArray.
                If TagNo = 7 Then


                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    NameINDEX = String.Empty
                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    ClassArray.Add(TagNo)
                    CPread.Append(bIndex)
                    CPread.Append(" :  ")
                    CPread.Append("Name ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)

                    CPread.AppendLine()
                    PBarIn.Value = strlength
                ElseIf TagNo = 9 Then


                    ' Fieldref, Methodref and InterfaceMethodref (tags 9, 10 and 11) each carry a
                    ' two-byte class index followed by a two-byte name-and-type index, read one
                    ' after the other and printed on one line.
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    NameINDEX = String.Empty
                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    CPread.Append(bIndex)
                    CPread.Append(" :  ")
                    CPread.Append("Fileldref Class ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    CPread.Append(", ")
                    CPread.Append("Name & Type ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    CPread.AppendLine()
                    PBarIn.Value = strlength
                ElseIf TagNo = 10 Then

                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    NameINDEX = String.Empty
                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    CPread.Append(bIndex)
                    CPread.Append(" :  ")
                    CPread.Append("Methodref Class ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    CPread.Append(", ")
                    CPread.Append("Name & Type ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    CPread.AppendLine()
                    PBarIn.Value = strlength
                ElseIf TagNo = 11 Then
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    NameINDEX = String.Empty
                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    CPread.Append(bIndex)
                    CPread.Append(" :  ")
                    CPread.Append("InterfaceMethodref Class ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    CPread.Append(", ")
                    CPread.Append("Name & Type ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    CPread.AppendLine()
                    PBarIn.Value = strlength
                ElseIf TagNo = 8 Then
                    ' A String entry (tag 8) holds the pool index of its UTF8 text; collecting
                    ' these in StringArray is what later decides which UTF8 entries become
                    ' editable rows.
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    NameINDEX = String.Empty

                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    StringArray.Add(TagNo)
                    CPread.Append(bIndex)
                    CPread.Append(" :  ")
                    CPread.Append("String ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    CPread.AppendLine()
                    PBarIn.Value = strlength
                ElseIf TagNo = 3 Then
                    ' An Integer entry is four big-endian bytes; they are copied to ConstantPool
                    ' before the negation below changes Decodebuffer in place, so the saved file
                    ' keeps the original bytes.
                    Decodebuffer = BinReader.ReadBytes(4)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 4


                    ' With the top bit set the value is negative, so the bytes are negated in
                    ' two's complement (invert every byte, then add 1 with carry from the last
                    ' byte) and the magnitude is printed after a minus sign. For FF FF FF FE:
                    ' inverted 00 00 00 01, plus 1 gives 00 00 00 02, printed as -2.
                    If Decodebuffer(Strg) > 127 Then
                        Decodebuffer(Strg) = Not (Decodebuffer(Strg))
                        Decodebuffer(1) = Not (Decodebuffer(1))
                        Decodebuffer(2) = Not (Decodebuffer(2))
                        Decodebuffer(3) = Not (Decodebuffer(3))
                        ' Adding 1 starts at the last byte; a byte that is 255 becomes 0 and
                        ' passes the carry to the byte before it, so inverted 00 00 01 FF becomes
                        ' 00 00 02 00.
                        If Decodebuffer(3) = 255 Then
                            Decodebuffer(3) = 0
                            If Decodebuffer(2) = 255 Then
                                Decodebuffer(2) = 0
                                If Decodebuffer(1) = 255 Then
                                    Decodebuffer(1) = 0
                                    If Decodebuffer(Strg) = 255 Then
                                        Decodebuffer(Strg) = 0
                                    Else
                                        Decodebuffer(Strg) = (Decodebuffer(Strg) + 1)
                                    End If
                                Else
                                    Decodebuffer(1) = (Decodebuffer(1) + 1)
                                End If
                            Else
                                Decodebuffer(2) = (Decodebuffer(2) + 1)
                            End If
                        Else
                            Decodebuffer(3) = (Decodebuffer(3) + 1)
                        End If

                        NameINDEX = String.Empty

                        ' The magnitude is summed as Decimal with byte weights 16777216, 65536,
                        ' 256 and 1, so 00 00 01 2C gives 256 + 44 = 300.
                        TagNo1 = CDec(Decodebuffer(Strg)) * 16777216
                        TagNo1 += CDec(Decodebuffer(1)) * 65536
                        TagNo1 += CDec(Decodebuffer(2)) * 256
                        TagNo1 += CDec(Decodebuffer(3))
                        CPread.Append(bIndex)
                        CPread.Append(" :  ")
                        CPread.Append("Integer ")
                        CPread.Append(":  -")
                        CPread.Append(TagNo1.ToString)
                        CPread.AppendLine()
                    Else


                        NameINDEX = String.Empty

                        TagNo1 = CDec(Decodebuffer(Strg)) * 16777216
                        TagNo1 += CDec(Decodebuffer(1)) * 65536
                        TagNo1 += CDec(Decodebuffer(2)) * 256
                        TagNo1 += CDec(Decodebuffer(3))
                        CPread.Append(bIndex)
                        CPread.Append(" :  ")
                        CPread.Append("Integer ")
                        CPread.Append(":  ")
                        CPread.Append(TagNo1.ToString)
                        CPread.AppendLine()
                    End If


                    PBarIn.Value = strlength
                ElseIf TagNo = 4 Then
                    ' A Float entry's four bytes go through the same steps as an Integer, so the
                    ' listing shows its bit pattern read as a signed 32-bit integer.
                    Decodebuffer = BinReader.ReadBytes(4)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 4

                    If Decodebuffer(Strg) > 127 Then
                        Decodebuffer(Strg) = Not (Decodebuffer(Strg))
                        Decodebuffer(1) = Not (Decodebuffer(1))
                        Decodebuffer(2) = Not (Decodebuffer(2))
                        Decodebuffer(3) = Not (Decodebuffer(3))
                        If Decodebuffer(3) = 255 Then
                            Decodebuffer(3) = 0
                            If Decodebuffer(2) = 255 Then
                                Decodebuffer(2) = 0
                                If Decodebuffer(1) = 255 Then
                                    Decodebuffer(1) = 0
                                    If Decodebuffer(Strg) = 255 Then
                                        Decodebuffer(Strg) = 0
                                    Else
                                        Decodebuffer(Strg) = (Decodebuffer(Strg) + 1)
                                    End If
                                Else
                                    Decodebuffer(1) = (Decodebuffer(1) + 1)
                                End If
                            Else
                                Decodebuffer(2) = (Decodebuffer(2) + 1)
                            End If
                        Else
                            Decodebuffer(3) = (Decodebuffer(3) + 1)
                        End If

                        NameINDEX = String.Empty

                        TagNo1 = CDec(Decodebuffer(Strg)) * 16777216
                        TagNo1 += CDec(Decodebuffer(1)) * 65536
                        TagNo1 += CDec(Decodebuffer(2)) * 256
                        TagNo1 += CDec(Decodebuffer(3))
                        CPread.Append(bIndex)
                        CPread.Append(" :  ")
                        CPread.Append("Float ")
                        CPread.Append(":  -")
                        CPread.Append(TagNo1.ToString)
                        CPread.AppendLine()
                    Else


                        NameINDEX = String.Empty

                        TagNo1 = CDec(Decodebuffer(Strg)) * 16777216
                        TagNo1 += CDec(Decodebuffer(1)) * 65536
                        TagNo1 += CDec(Decodebuffer(2)) * 256
                        TagNo1 += CDec(Decodebuffer(3))
                        CPread.Append(bIndex)
                        CPread.Append(" :  ")
                        CPread.Append("Float ")
                        CPread.Append(":  ")
                        CPread.Append(TagNo1.ToString)
                        CPread.AppendLine()
                    End If

                    PBarIn.Value = strlength
                ElseIf TagNo = 5 Then
                    ' A Long entry takes eight bytes and is negated the same way across all eight
                    ' when its top bit is set.
                    Decodebuffer = BinReader.ReadBytes(8)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 8

                    If Decodebuffer(Strg) > 127 Then
                        Decodebuffer(Strg) = Not (Decodebuffer(Strg))
                        Decodebuffer(1) = Not (Decodebuffer(1))
                        Decodebuffer(2) = Not (Decodebuffer(2))
                        Decodebuffer(3) = Not (Decodebuffer(3))
                        Decodebuffer(4) = Not (Decodebuffer(4))
                        Decodebuffer(5) = Not (Decodebuffer(5))
                        Decodebuffer(6) = Not (Decodebuffer(6))
                        Decodebuffer(7) = Not (Decodebuffer(7))
                        If Decodebuffer(7) = 255 Then
                            Decodebuffer(7) = 0
                            If Decodebuffer(6) = 255 Then
                                Decodebuffer(6) = 0
                                If Decodebuffer(5) = 255 Then
                                    Decodebuffer(5) = 0
                                    If Decodebuffer(4) = 255 Then
                                        Decodebuffer(4) = 0
                                        If Decodebuffer(3) = 255 Then
                                            Decodebuffer(3) = 0
                                            If Decodebuffer(2) = 255 Then
                                                Decodebuffer(2) = 0
                                                If Decodebuffer(1) = 255 Then
                                                    Decodebuffer(1) = 0
                                                    If Decodebuffer(Strg) = 255 Then
                                                        Decodebuffer(Strg) = 0
                                                    Else
                                                        Decodebuffer(Strg) = (Decodebuffer(Strg) + 1)
                                                    End If
                                                Else
                                                    Decodebuffer(1) = (Decodebuffer(1) + 1)
                                                End If
                                            Else
                                                Decodebuffer(2) = (Decodebuffer(2) + 1)
                                            End If
                                        Else
                                            Decodebuffer(3) = (Decodebuffer(3) + 1)
                                        End If
                                    Else
                                        Decodebuffer(4) = (Decodebuffer(4) + 1)
                                    End If
                                Else
                                    Decodebuffer(5) = (Decodebuffer(5) + 1)
                                End If
                            Else
                                Decodebuffer(6) = (Decodebuffer(6) + 1)
                            End If
                        Else
                            Decodebuffer(7) = (Decodebuffer(7) + 1)
                        End If

                        NameINDEX = String.Empty

                        ' The upper four bytes are weighted by 4294967296 on top of the usual four
                        ' weights, so 00 00 00 01 00 00 00 02 sums to 4294967296 + 2 = 4294967298.
                        TagNo1 = CDec(Decodebuffer(Strg)) * 16777216 * 4294967296D
                        TagNo1 += CDec(Decodebuffer(1)) * 65536 * 4294967296D
                        TagNo1 += CDec(Decodebuffer(2)) * 256 * 4294967296D
                        TagNo1 += CDec(Decodebuffer(3)) * 4294967296D

                        TagNo1 += CDec(Decodebuffer(4)) * 16777216
                        TagNo1 += CDec(Decodebuffer(5)) * 65536
                        TagNo1 += CDec(Decodebuffer(6)) * 256
                        TagNo1 += CDec(Decodebuffer(7))

                        CPread.Append(bIndex)
                        CPread.Append(" :  ")
                        CPread.Append("Long ")
                        CPread.Append(":  -")
                        CPread.Append(TagNo1.ToString)
                        CPread.AppendLine()
                    Else


                        NameINDEX = String.Empty

                        TagNo1 = CDec(Decodebuffer(Strg)) * 16777216 * 4294967296D
                        TagNo1 += CDec(Decodebuffer(1)) * 65536 * 4294967296D
                        TagNo1 += CDec(Decodebuffer(2)) * 256 * 4294967296D
                        TagNo1 += CDec(Decodebuffer(3)) * 4294967296D

                        TagNo1 += CDec(Decodebuffer(4)) * 16777216
                        TagNo1 += CDec(Decodebuffer(5)) * 65536
                        TagNo1 += CDec(Decodebuffer(6)) * 256
                        TagNo1 += CDec(Decodebuffer(7))
                        CPread.Append(bIndex)
                        CPread.Append(" :  ")
                        CPread.Append("Long ")
                        CPread.Append(":  ")
                        CPread.Append(TagNo1.ToString)
                        CPread.AppendLine()
                    End If
                    ' Long and Double take two pool slots, so bIndex and the loop counter i both
                    ' move one more and an "Empty" row is printed for the unused slot; without
                    ' this every later index in the listing and in UTFArray would be off by one.
                    bIndex = bIndex + 1
                    CPread.Append(bIndex)
                    CPread.Append(" :  ")
                    CPread.Append("Empty ")
                    CPread.AppendLine()
                    i = i + 1
                    PBarIn.Value = strlength
                ElseIf TagNo = 6 Then
                    ' A Double entry is printed the same way as a Long, as its eight bytes read as
                    ' a signed 64-bit integer.
                    Decodebuffer = BinReader.ReadBytes(8)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 8
                    If Decodebuffer(Strg) > 127 Then
                        Decodebuffer(Strg) = Not (Decodebuffer(Strg))
                        Decodebuffer(1) = Not (Decodebuffer(1))
                        Decodebuffer(2) = Not (Decodebuffer(2))
                        Decodebuffer(3) = Not (Decodebuffer(3))
                        Decodebuffer(4) = Not (Decodebuffer(4))
                        Decodebuffer(5) = Not (Decodebuffer(5))
                        Decodebuffer(6) = Not (Decodebuffer(6))
                        Decodebuffer(7) = Not (Decodebuffer(7))
                        If Decodebuffer(7) = 255 Then
                            Decodebuffer(7) = 0
                            If Decodebuffer(6) = 255 Then
                                Decodebuffer(6) = 0
                                If Decodebuffer(5) = 255 Then
                                    Decodebuffer(5) = 0
                                    If Decodebuffer(4) = 255 Then
                                        Decodebuffer(4) = 0
                                        If Decodebuffer(3) = 255 Then
                                            Decodebuffer(3) = 0
                                            If Decodebuffer(2) = 255 Then
                                                Decodebuffer(2) = 0
                                                If Decodebuffer(1) = 255 Then
                                                    Decodebuffer(1) = 0
                                                    If Decodebuffer(Strg) = 255 Then
                                                        Decodebuffer(Strg) = 0
                                                    Else
                                                        Decodebuffer(Strg) = (Decodebuffer(Strg) + 1)
                                                    End If
                                                Else
                                                    Decodebuffer(1) = (Decodebuffer(1) + 1)
                                                End If
                                            Else
                                                Decodebuffer(2) = (Decodebuffer(2) + 1)
                                            End If
                                        Else
                                            Decodebuffer(3) = (Decodebuffer(3) + 1)
                                        End If
                                    Else
                                        Decodebuffer(4) = (Decodebuffer(4) + 1)
                                    End If
                                Else
                                    Decodebuffer(5) = (Decodebuffer(5) + 1)
                                End If
                            Else
                                Decodebuffer(6) = (Decodebuffer(6) + 1)
                            End If
                        Else
                            Decodebuffer(7) = (Decodebuffer(7) + 1)
                        End If

                        NameINDEX = String.Empty
                        TagNo1 = CDec(Decodebuffer(Strg)) * 16777216 * 4294967296D
                        TagNo1 += CDec(Decodebuffer(1)) * 65536 * 4294967296D
                        TagNo1 += CDec(Decodebuffer(2)) * 256 * 4294967296D
                        TagNo1 += CDec(Decodebuffer(3)) * 4294967296D

                        TagNo1 += CDec(Decodebuffer(4)) * 16777216
                        TagNo1 += CDec(Decodebuffer(5)) * 65536
                        TagNo1 += CDec(Decodebuffer(6)) * 256
                        TagNo1 += CDec(Decodebuffer(7))

                        CPread.Append(bIndex)
                        CPread.Append(" :  ")
                        CPread.Append("Double ")
                        CPread.Append(":  -")
                        CPread.Append(TagNo1.ToString)
                        CPread.AppendLine()
                    Else


                        NameINDEX = String.Empty

                        TagNo1 = CDec(Decodebuffer(Strg)) * 16777216 * 4294967296D
                        TagNo1 += CDec(Decodebuffer(1)) * 65536 * 4294967296D
                        TagNo1 += CDec(Decodebuffer(2)) * 256 * 4294967296D
                        TagNo1 += CDec(Decodebuffer(3)) * 4294967296D

                        TagNo1 += CDec(Decodebuffer(4)) * 16777216
                        TagNo1 += CDec(Decodebuffer(5)) * 65536
                        TagNo1 += CDec(Decodebuffer(6)) * 256
                        TagNo1 += CDec(Decodebuffer(7))
                        CPread.Append(bIndex)

                        CPread.Append(" :  ")
                        CPread.Append("Double ")
                        CPread.Append(":  ")
                        CPread.Append(TagNo1.ToString)
                        CPread.AppendLine()
                    End If

                    bIndex = bIndex + 1
                    CPread.Append(bIndex)
                    CPread.Append(" :  ")
                    CPread.Append("Empty ")
                    CPread.AppendLine()
                    i = i + 1
                    PBarIn.Value = strlength
                ElseIf TagNo = 12 Then
                    ' A name-and-type entry (tag 12) holds a two-byte name index and a two-byte
                    ' descriptor index.
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    NameINDEX = String.Empty

                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    CPread.Append(bIndex)
                    CPread.Append(" :  ")
                    CPread.Append("Name & Type ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    CPread.Append(", ")
                    CPread.Append("Descriptor ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    CPread.AppendLine()
                    PBarIn.Value = strlength
                ElseIf TagNo = 1 Then
                    ' A UTF8 entry (tag 1) is a two-byte byte length followed by that many bytes
                    ' of text.
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    NameINDEX = String.Empty

                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)


                    ' The text is decoded through a StreamReader, so the BinaryReader is closed
                    ' here and a new one is opened after the text; TagNo2 keeps the offset where
                    ' the text starts.
                    BinReader.Close()
                    TagNo2 = strlength
                    Dim AR As String
                    ' A StreamReader decodes as UTF-8 by default, and seeking its BaseStream
                    ' before the first Read makes decoding start at the first text byte.
                    txtReader = New StreamReader(input)
                    AR = String.Empty
                    txtReader.BaseStream.Seek(strlength, SeekOrigin.Begin)

                    ' j counts bytes, not characters: after each character j is moved on by that
                    ' character's UTF-8 byte count minus 1, and the For adds the last 1. For "é",
                    ' two bytes, j moves by 2, so the loop stops after TagNo bytes of text.
                    For j = 0 To TagNo - 1 Step 1

                        AR = ChrW(txtReader.Read())
                        Dim MyUTF8Encoding As UTF8Encoding = New UTF8Encoding()
                        j += (MyUTF8Encoding.GetByteCount(AR) - 1)

                        NameINDEX += AR
                    Next

                    ' The byte length, not the character count, is added, which keeps strlength
                    ' equal to the file offset just past the text.
                    strlength += TagNo

                    UTBool = True


                    CPread.Append(bIndex)
                    CPread.Append(" :  ")
                    CPread.Append("UTF8 ")
                    CPread.Append(":  ")
                    CPread.Append(NameINDEX)
                    CPread.AppendLine()

                    txtReader.Close()


                    ' During a filtered folder scan, a file counts as a match when any UTF8 entry
                    ' equals the search text exactly, with case.
                    If FilterCheck.IsChecked = True Then
                        If SearchBox.Text <> "" Then


                            If NameINDEX = SearchBox.Text Then
                                foundSearch = True
                            End If

                        End If
                    End If

                    ' UTFArray rows are filled in pool order, and k1 is always the next free row.
                    UTFArray(k1, 0) = bIndex
                    UTFArray(k1, 1) = NameINDEX
                    UTF8buff.AppendLine(NameINDEX)


                    k1 = k1 + 1


                    ' The reopened reader is seeked back to TagNo2, the start of the text, and the
                    ' text bytes are copied raw into ConstantPool until the offset reaches
                    ' strlength, so the pool keeps the file's exact bytes rather than a
                    ' re-encoding of the decoded string; the reader is also left positioned at the
                    ' next tag.
                    BinReader = New BinaryReader(New FileStream(input, FileMode.Open, FileAccess.Read))
                    BinReaderclose = 1
                    BinReader.BaseStream.Seek(TagNo2, SeekOrigin.Begin)

                    Do Until TagNo2 = strlength
                        Decodebuffer = BinReader.ReadBytes(1)


                        For Each bt As Byte In Decodebuffer
                            ConstantPool(ConstentIndex) = bt
                            ConstentIndex += 1
                        Next
                        TagNo2 += 1
                    Loop

                    PBarIn.Value = strlength

                    j = j + 1
                ElseIf TagNo = 15 Then
                    ' A MethodHandle entry (tag 15) has a one-byte kind and a two-byte reference
                    ' index, three bytes after the tag.
                    Decodebuffer = BinReader.ReadBytes(1)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next

                    strlength += 1
                    NameINDEX = String.Empty

                    TagNo = Decodebuffer(Strg)



                    CPread.Append(bIndex)
                    CPread.Append(" :  ")
                    CPread.Append("MethodHandle Kind ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    CPread.Append(", ")
                    CPread.Append("Reference ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    CPread.AppendLine()
                    PBarIn.Value = strlength
                ElseIf TagNo = 16 Then
                    ' A MethodType entry (tag 16) has one two-byte descriptor index.
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    NameINDEX = String.Empty
                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    CPread.Append(bIndex)
                    CPread.Append(" :  ")
                    CPread.Append("MethodType Descriptor ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    CPread.AppendLine()
                    PBarIn.Value = strlength
                ElseIf TagNo = 18 Then
                    ' An InvokeDynamic entry (tag 18) has a two-byte bootstrap attribute index
                    ' followed by a two-byte name-and-type index.
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1

                    Next
                    strlength += 2
                    NameINDEX = String.Empty

                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    CPread.Append(bIndex)
                    CPread.Append(" :  ")
                    CPread.Append("InvokeDynamic Attr ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    Decodebuffer = BinReader.ReadBytes(2)
                    For Each bt As Byte In Decodebuffer
                        ConstantPool(ConstentIndex) = bt
                        ConstentIndex += 1
                    Next
                    strlength += 2
                    TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                    CPread.Append(", ")
                    CPread.Append("Name & Type ")
                    CPread.Append(":  ")
                    CPread.Append(TagNo)
                    CPread.AppendLine()
                    PBarIn.Value = strlength
                End If

            Next

            ' Once the whole pool is read, every UTF8 entry that some String constant points at
            ' becomes a string row, in ascending pool order, the order Save reads the rows in.
            For k = 1 To k1 - 1
                ' StringArray holds boxed ULong values, so the index is converted to ULong;
                ' ArrayList.Contains compares with Equals, and a boxed value of another integer
                ' type would not be equal even with the same number.
                If StringArray.Contains(CULng(UTFArray(k, 0))) Then
                    PreviewArray(v, 0) = UTFArray(k, 0)
                    PreviewArray(v, 1) = UTFArray(k, 1)
                    UTF8StringOnlybuff.AppendLine(UTFArray(k, 1))
                    v = v + 1
                    strgCount = strgCount + 1
                End If
            Next

            ' Each PreviewArray row is copied into its own String() array because the grid columns
            ' bind to "[0]" and "[1]" on each row object.
            For k = 1 To v - 1
                Dim ar1(PreviewArray.GetUpperBound(1)) As String
                For k2 = 0 To PreviewArray.GetUpperBound(1)
                    ar1(k2) = PreviewArray(k, k2)
                Next
                StringPreview.Add(ar1)
            Next

            ' Every UTF8 row goes into ArrayUTF in the same pool order; CheckthisClass relies on
            ' the n-th row being the n-th UTF8 entry in the pool.
            For k = 1 To k1 - 1
                Dim ar1(UTFArray.GetUpperBound(1)) As String
                For k2 = 0 To UTFArray.GetUpperBound(1)
                    ar1(k2) = UTFArray(k, k2)

                Next
                ArrayUTF.Add(ar1)

            Next

            Gnread.Append("   Total UTF8 Strings")
            Gnread.Append(" :  ")
            Gnread.Append(strgCount.ToString)
            Gnread.AppendLine()

            ' Right after the pool come the two access-flag bytes, kept raw for Save and decoded
            ' for the general view.
            Decodebuffer = BinReader.ReadBytes(2)
            accessbuff = Decodebuffer
            strlength += 2
            TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)

            Gnread.Append("Access Flag ")
            Gnread.Append(":  ")

            Dim Access As Long

            ' Each flag is tested as a bit mask, so the value 0x0021 contains bits 0x0001 and
            ' 0x0020 and prints "Pubilc Super ".
            Access = &H1
            If (TagNo And Access) = Access Then
                Gnread.Append("Pubilc ")
            End If
            Access = &H10
            If (TagNo And Access) = Access Then
                Gnread.Append("Final ")
            End If
            Access = &H20
            If (TagNo And Access) = Access Then
                Gnread.Append("Super ")
            End If
            Access = &H200
            If (TagNo And Access) = Access Then
                Gnread.Append("Interface ")
            End If
            Access = &H400
            If (TagNo And Access) = Access Then
                Gnread.Append("Abstract ")
            End If
            Access = &H1000
            If (TagNo And Access) = Access Then
                Gnread.Append("Synthetic ")
            End If
            Access = &H2000
            If (TagNo And Access) = Access Then
                Gnread.Append("Annotation ")
            End If
            Access = &H4000
            If (TagNo And Access) = Access Then
                Gnread.Append("Enum ")
            End If
            Gnread.AppendLine()

            ' this_class and super_class are pool indexes of Class entries; CheckthisClass turns
            ' each into its name by walking ConstantPool and ArrayUTF, both of which are complete
            ' at this point.
            Decodebuffer = BinReader.ReadBytes(2)
            thisclassbuff = Decodebuffer

            strlength += 2
            TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
            ClassName = CheckthisClass(TagNo.ToString)

            Gnread.Append("Class Name ")
            Gnread.Append(":  ")
            Gnread.Append(ClassName)
            Gnread.AppendLine()
            Decodebuffer = BinReader.ReadBytes(2)
            superclassbuff = Decodebuffer
            strlength += 2
            TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)

            NameInterface = CheckthisClass(TagNo.ToString)
            Gnread.Append("Super Class ")
            Gnread.Append(":  ")
            Gnread.Append(NameInterface)
            Gnread.AppendLine()

            PBarIn.Value = strlength
            Decodebuffer = BinReader.ReadBytes(2)
            interfaceCountbuff = Decodebuffer
            strlength += 2
            TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
            FullCount = CInt(TagNo)
            Gnread.Append("Interface Count ")
            Gnread.Append(":  ")
            Gnread.Append(TagNo)
            Gnread.AppendLine()
            ' interfacec is sized to the rest of the file; each interface is a two-byte Class
            ' index that is copied raw and also resolved to a name for the general view.
            ReDim interfacec(BinReader.BaseStream.Length - strlength)
            bIndex = 0

            For i = 0 To FullCount - 1 Step 1

                System.Windows.Forms.Application.DoEvents()
                bIndex = bIndex + 1
                Decodebuffer = BinReader.ReadBytes(2)

                For Each bt As Byte In Decodebuffer
                    interfacec(InterfaceIndex) = bt
                    InterfaceIndex += 1
                Next
                strlength += 2
                TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)

                NameInterface = CheckthisClass(TagNo.ToString)
                Gnread.Append("   ")
                Gnread.Append(bIndex)
                Gnread.Append(" :  ")
                Gnread.Append(NameInterface)
                Gnread.AppendLine()

                PBarIn.Value = strlength
            Next

            ' Each field is four two-byte values (access, name, descriptor, attribute count)
            ' followed by its attributes, all copied raw into fieldc; only the attribute count is
            ' decoded, because it decides how many attributes follow.
            Decodebuffer = BinReader.ReadBytes(2)
            strlength += 2
            TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
            FullCount = TagNo
            fieldCountbuff = Decodebuffer
            ReDim fieldc(BinReader.BaseStream.Length - strlength)

            Gnread.Append("Field Count : ")
            Gnread.Append(FullCount)
            Gnread.AppendLine()

            bIndex = 0
            For i = 0 To FullCount - 1 Step 1
                System.Windows.Forms.Application.DoEvents()
                bIndex = bIndex + 1
                Fldread.Append("Field : ")
                Fldread.Append(bIndex)
                Fldread.AppendLine()

                Decodebuffer = BinReader.ReadBytes(2)

                For Each bt As Byte In Decodebuffer
                    fieldc(FieldIndex) = bt
                    FieldIndex += 1
                Next
                strlength += 2
                PBarIn.Value = strlength

                Decodebuffer = BinReader.ReadBytes(2)

                For Each bt As Byte In Decodebuffer
                    fieldc(FieldIndex) = bt
                    FieldIndex += 1
                Next

                strlength += 2

                Decodebuffer = BinReader.ReadBytes(2)

                For Each bt As Byte In Decodebuffer
                    fieldc(FieldIndex) = bt
                    FieldIndex += 1
                Next
                strlength += 2

                PBarIn.Value = strlength
                Decodebuffer = BinReader.ReadBytes(2)

                For Each bt As Byte In Decodebuffer
                    fieldc(FieldIndex) = bt
                    FieldIndex += 1
                Next
                strlength += 2
                TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                PBarIn.Value = strlength

                FieldAttrC = CInt(TagNo)
                ' Each attribute is a two-byte name index, a four-byte length, and then that many
                ' bytes, which are read in one call; a length of 00 00 00 0A takes the next 10
                ' bytes.
                For j = 0 To FieldAttrC - 1

                    Decodebuffer = BinReader.ReadBytes(2)

                    For Each bt As Byte In Decodebuffer

                        fieldc(FieldIndex) = bt
                        FieldIndex += 1
                    Next
                    strlength += 2
                    Decodebuffer = BinReader.ReadBytes(4)

                    For Each bt As Byte In Decodebuffer
                        fieldc(FieldIndex) = bt
                        FieldIndex += 1
                    Next
                    strlength += 4

                    TagNo1 = CDec(Decodebuffer(Strg)) * 16777216
                    TagNo1 += CDec(Decodebuffer(1)) * 65536
                    TagNo1 += CDec(Decodebuffer(2)) * 256
                    TagNo1 += CDec(Decodebuffer(3))
                    ' ReadBytes takes the Decimal length as its count; the body is stored without
                    ' being decoded.
                    Decodebuffer = BinReader.ReadBytes(TagNo1)

                    For Each bt As Byte In Decodebuffer
                        fieldc(FieldIndex) = bt
                        FieldIndex += 1
                    Next
                    strlength += TagNo1


                    PBarIn.Value = strlength
                Next
            Next

            ' Methods have the same layout as fields (four two-byte values, then attributes) and
            ' are copied raw into MethodC, where CheckthisMethod and Save later find them by
            ' offset.
            Decodebuffer = BinReader.ReadBytes(2)
            MethodCountbuff = Decodebuffer
            strlength += 2
            TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
            MethodCount = CInt(TagNo)
            ReDim MethodC(BinReader.BaseStream.Length - strlength)
            Gnread.Append("Methods Count : ")
            Gnread.Append(MethodCount)
            Gnread.AppendLine()

            bIndex = 0
            For i = 0 To MethodCount - 1 Step 1
                System.Windows.Forms.Application.DoEvents()
                bIndex = bIndex + 1

                Decodebuffer = BinReader.ReadBytes(2)

                For Each bt As Byte In Decodebuffer
                    MethodC(MethodIndex) = bt
                    MethodIndex += 1
                Next
                strlength += 2
                TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                Mtdread.Append("Method : ")
                Mtdread.Append(bIndex)
                Mtdread.Append(" :  ")
                Mtdread.AppendLine()

                Decodebuffer = BinReader.ReadBytes(2)

                For Each bt As Byte In Decodebuffer
                    MethodC(MethodIndex) = bt
                    MethodIndex += 1
                Next
                strlength += 2

                Decodebuffer = BinReader.ReadBytes(2)

                For Each bt As Byte In Decodebuffer
                    MethodC(MethodIndex) = bt
                    MethodIndex += 1
                Next

                strlength += 2
                PBarIn.Value = strlength
                Decodebuffer = BinReader.ReadBytes(2)

                For Each bt As Byte In Decodebuffer
                    MethodC(MethodIndex) = bt
                    MethodIndex += 1
                Next
                strlength += 2
                TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)
                MethodAftrC = CInt(TagNo)
                ' Method attributes, including each Code attribute, are stored whole using their
                ' four-byte length; the bytecode inside is only examined later by CheckthisMethod.
                For j = 0 To MethodAftrC - 1

                    Decodebuffer = BinReader.ReadBytes(2)

                    For Each bt As Byte In Decodebuffer
                        MethodC(MethodIndex) = bt
                        MethodIndex += 1
                    Next
                    strlength += 2
                    Decodebuffer = BinReader.ReadBytes(4)

                    For Each bt As Byte In Decodebuffer
                        MethodC(MethodIndex) = bt
                        MethodIndex += 1
                    Next
                    strlength += 4

                    TagNo1 = CDec(Decodebuffer(Strg)) * 16777216
                    TagNo1 += CDec(Decodebuffer(1)) * 65536
                    TagNo1 += CDec(Decodebuffer(2)) * 256
                    TagNo1 += CDec(Decodebuffer(3))
                    Decodebuffer = BinReader.ReadBytes(TagNo1)

                    For Each bt As Byte In Decodebuffer
                        MethodC(MethodIndex) = bt
                        MethodIndex += 1
                    Next
                    strlength += TagNo1


                    PBarIn.Value = strlength
                Next
                PBarIn.Value = strlength
            Next
            bIndex = 0
            ' The seek of 0 from Current leaves the position where it is; the rest of the file,
            ' from the class attribute count to the end, is read as remainingbuff, and its first
            ' two bytes are the attribute count printed below.
            BinReader.BaseStream.Seek(0, SeekOrigin.Current)
            Decodebuffer = BinReader.ReadBytes(BinReader.BaseStream.Length - strlength)
            remainingbuff = Decodebuffer
            strlength += BinReader.BaseStream.Length - strlength
            TagNo = (Decodebuffer(Strg) * 256) + Decodebuffer(1)

            Gnread.Append("Attr Count : ")
            Gnread.Append(TagNo)
            Gnread.AppendLine()

            BinReader.Close()
            BinReaderclose = 0

            ' The search runs over MethodC only after every method byte is stored and MethodIndex
            ' holds their count, which is where CheckthisMethod stops; it fills LocletBox and
            ' LocletCount when it finds a listed operand.
            getmth = CheckthisMethod(2052)
            If getmth = True Then


                Gnread.AppendLine()
                Gnread.Append(" *********** Loclets Value ***********")
                Gnread.AppendLine()
                Gnread.AppendLine()
                Gnread.Append("Loclet Value")
                Gnread.Append(" :  ")
                Gnread.Append(LocletBox.Text)
                Gnread.AppendLine()


            Else


                Gnread.AppendLine()
                Gnread.Append(" *********** Loclets Value ***********")
                Gnread.AppendLine()
                Gnread.AppendLine()
                Gnread.Append("Loclet Value")
                Gnread.Append(" :  ")
                Gnread.Append("Not Found")
                Gnread.AppendLine()


            End If

            ' The grid is emptied first; columns are created only on the first load, headed from
            ' PreviewArray row 0 and bound to the row arrays' indexers, so later loads reuse them.
            Dim arEmpty As New ArrayList()
            DGString.ItemsSource = arEmpty.ToArray
            If DGString.Columns.Count < 1 Then
                For strg7 = 0 To PreviewArray.GetUpperBound(1)
                    Dim col As New System.Windows.Controls.DataGridTextColumn()
                    col.Header = PreviewArray(0, strg7)
                    col.Binding = New System.Windows.Data.Binding("[" + strg7.ToString() + "]")
                    col.ElementStyle = Resources.Item("myElementStyle")
                    DGString.Columns.Add(col)
                Next
            End If
            ' Set only after every step above has succeeded, so callers fill the views and enable
            ' saving only after a full parse.
            FileOKBool = True

            PBarIn.Visibility = Windows.Visibility.Collapsed
            LBStatus.Content = "Class File Imported Susseccfully"

        Catch ex As Exception
            ' Any exception during parsing ends here, including an index that runs past a buffer
            ' on a truncated file: the open reader is closed, and UTBool and FileOKBool are
            ' cleared so the callers skip filling the views.
            If BinReaderclose = 1 Then
                BinReader.Close()
                BinReaderclose = 0
            End If
            UTBool = False
            FileOKBool = False
            PBarIn.Visibility = Windows.Visibility.Collapsed
            LBStatus.Content = "Error!, Class File not Imported Susseccfully, Try Again"
            MsgBox("Error!, Class File not Imported Successfully")
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Writes a new class file from the buffers of the last parse, section by section in file
    ''' order. Only two things can differ from the input: UTF8 entries whose pool index appears in
    ''' StringPreview get that row's text with a new length, and the two MethodC bytes at
    ''' LocletCount get the LocletBox value. Every other byte is copied as read, so the pool count
    ''' and all indexes in the file stay as they were.
    ''' </summary>
    Private Sub ClassSave_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ClassSave.Click
        Try
            SaveFileDialog1.Filter = "Class Files|*.class"
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.ShowDialog()
            If SaveFileDialog1.FileName = "" Or SaveFileDialog1.FileName = "SaveFileDialog1" Then
                LBStatus.Content = "File Name not Selected"
                Exit Sub
            End If
            ' The old file is deleted first because FileMode.OpenOrCreate does not truncate;
            ' without this a shorter output would keep stale bytes from the old file at its end.
            If File.Exists(SaveFileDialog1.FileName) Then
                File.Delete(SaveFileDialog1.FileName)
            End If
            Dim writestream As New FileStream(SaveFileDialog1.FileName, FileMode.OpenOrCreate, FileAccess.Write, FileShare.None)
            ' Only single bytes are written, so the encoding given to the writer does not affect
            ' the output.
            binwriter = New BinaryWriter(writestream, System.Text.Encoding.Default)
            Binwriterclose = 1
            Dim k As Long = 0
            Dim StringCount As Long = 0
            Dim count As Long = 0


            For k = 0 To Magicbuff.Count - 1
                binwriter.Write(Magicbuff(k))

            Next

            For k = 0 To MinorVerbuff.Count - 1
                binwriter.Write(MinorVerbuff(k))
            Next
            For k = 0 To MajorVerbuff.Count - 1
                binwriter.Write(MajorVerbuff(k))
            Next
            k = 0
            For k = 0 To ContantCountbuff.Count - 1
                binwriter.Write(ContantCountbuff(k))
            Next
            ' index6 follows the pool index of the entry being written (1 after the first tag),
            ' readbuff is the offset in ConstantPool, and count is how many StringPreview rows
            ' have been written so far.
            Dim nextbuff As Long = 0
            Dim index6 As Long = 0
            Dim readbuff As Long = 0

            ' Each pass writes one tag byte and then copies the operand bytes its tag needs, the
            ' same sizes ClassOpenFun read, so readbuff lands on the next tag; the loop ends at
            ' ConstentIndex, the number of pool bytes stored.
            Do While readbuff < ConstentIndex
                System.Windows.Forms.Application.DoEvents()
                nextbuff = ConstantPool(readbuff)
                binwriter.Write(ConstantPool(readbuff))
                index6 = index6 + 1
                readbuff = readbuff + 1
                If nextbuff = 7 Then
                    For k = 0 To 1 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    k = 0
                ElseIf nextbuff = 9 Then
                    For k = 0 To 3 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    k = 0
                ElseIf nextbuff = 10 Then
                    For k = 0 To 3 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    k = 0
                ElseIf nextbuff = 11 Then
                    For k = 0 To 3 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    k = 0
                ElseIf nextbuff = 8 Then
                    For k = 0 To 1 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    k = 0
                ElseIf nextbuff = 3 Then
                    For k = 0 To 3 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    k = 0
                ElseIf nextbuff = 4 Then
                    For k = 0 To 3 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    k = 0
                ElseIf nextbuff = 5 Then
                    For k = 0 To 7 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    ' Long and Double occupy two pool indexes, so index6 moves one more to stay
                    ' equal to the indexes stored in StringPreview.
                    index6 = index6 + 1
                    k = 0
                ElseIf nextbuff = 6 Then
                    For k = 0 To 7 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    index6 = index6 + 1
                    k = 0

                ElseIf nextbuff = 12 Then
                    For k = 0 To 3 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    k = 0

                ElseIf nextbuff = 1 Then

                    ' The row compared is the count-th StringPreview row, the next one not yet
                    ' written, so the rows must be in ascending pool order to pair with the
                    ' entries. Once every row is used, Num stays 0, no index matches, and the
                    ' entry is copied unchanged.
                    StringCount = 0
                    Dim Num As Integer = 0
                    Dim srg As String = String.Empty
                    Dim UTFen As New UTF8Encoding()
                    For Each s As String() In StringPreview
                        System.Windows.Forms.Application.DoEvents()
                        If StringCount = count Then
                            srg = s(1)
                            Num = CInt(s(0))
                            Exit For
                        End If
                        StringCount = StringCount + 1
                    Next


                    ' Rows (5, "Hi") and (9, "Bye"): at index 5 row 0 matches and "Hi" is written;
                    ' at index 7 row 1 holds 9, so the original entry is copied; at index 9 row 1
                    ' matches and "Bye" is written.
                    If index6 = Num Then
                        ' The new length is the UTF-8 byte count, written big-endian: for "Hi" the
                        ' count 2 becomes hex "0002", giving bytes 00 02. The old entry is then
                        ' skipped by its own stored length, so readbuff lands on the next tag.
                        Decodebuffer = (UTFen.GetBytes(srg))

                        Dim length As Integer
                        length = UTFen.GetByteCount(srg)
                        Dim hm As String = Encodemake2byte(Hex(length))
                        Dim a1 As Integer = Integer.Parse(hm.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                        Dim a2 As Integer = Integer.Parse(hm.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)
                        binwriter.Write(System.Convert.ToByte(a1))
                        binwriter.Write(System.Convert.ToByte(a2))
                        For Each i In Decodebuffer

                            binwriter.Write(i)
                        Next
                        count += 1
                        Dim len As Integer = (ConstantPool(readbuff) * 256) + ConstantPool(readbuff + 1)
                        readbuff = readbuff + 2
                        readbuff = readbuff + len
                    Else
                        ' An unmatched entry is copied as stored: its two length bytes, then that
                        ' many text bytes.
                        Dim len As Integer = (ConstantPool(readbuff) * 256) + ConstantPool(readbuff + 1)
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1

                        For k = 0 To len - 1 Step 1
                            binwriter.Write(ConstantPool(readbuff))
                            readbuff = readbuff + 1
                        Next

                    End If
                    k = 0
                ElseIf nextbuff = 15 Then
                    ' A MethodHandle entry copies three operand bytes: the one-byte kind and the
                    ' two-byte reference.
                    For k = 0 To 2 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    k = 0
                ElseIf nextbuff = 16 Then
                    For k = 0 To 1 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    k = 0
                ElseIf nextbuff = 18 Then
                    For k = 0 To 3 Step 1
                        binwriter.Write(ConstantPool(readbuff))
                        readbuff = readbuff + 1
                    Next
                    k = 0
                End If



            Loop

            ' After the pool come the raw access flags, this and super class, and the counts and
            ' bodies of interfaces, fields and methods, in file order.
            k = 0
            For k = 0 To accessbuff.Count - 1
                binwriter.Write(accessbuff(k))

            Next
            k = 0
            For k = 0 To thisclassbuff.Count - 1
                binwriter.Write(thisclassbuff(k))

            Next
            k = 0
            For k = 0 To superclassbuff.Count - 1
                binwriter.Write(superclassbuff(k))

            Next
            k = 0
            For k = 0 To interfaceCountbuff.Count - 1
                binwriter.Write(interfaceCountbuff(k))

            Next
            k = 0
            ' interfacec, fieldc and MethodC are oversized arrays, so only their counted bytes
            ' (InterfaceIndex, FieldIndex, MethodIndex) are written.
            For k = 0 To InterfaceIndex - 1
                binwriter.Write(interfacec(k))

            Next
            k = 0
            For k = 0 To fieldCountbuff.Count - 1
                binwriter.Write(fieldCountbuff(k))

            Next
            k = 0
            For k = 0 To FieldIndex - 1
                binwriter.Write(fieldc(k))

            Next
            k = 0
            For k = 0 To MethodCountbuff.Count - 1
                binwriter.Write(MethodCountbuff(k))

            Next
            k = 0

            ' Method bytes are copied as stored except at LocletCount. LocletBox is emptied at
            ' each load and filled only when CheckthisMethod finds a match, so text that came from
            ' the load means LocletCount was set for this file.
            For k = 0 To MethodIndex - 1
                If LocletBox.Text <> "" Then
                    If LocletCount = k Then
                        Dim Temp As Integer
                        ' Convert.ToInt16 accepts -32768 to 32767 and throws on text that is not a
                        ' number, which ends the save in the Catch. The value is written
                        ' big-endian: 300 is hex "12C", padded to "012C", giving bytes 01 2C; k
                        ' moves one extra so the For also skips the second original byte.
                        Temp = System.Convert.ToInt16(LocletBox.Text)
                        Dim hm As String = Encodemake2byte(Hex(Temp))
                        Dim a1 As Integer = Integer.Parse(hm.Substring(0, 2), System.Globalization.NumberStyles.HexNumber)
                        Dim a2 As Integer = Integer.Parse(hm.Substring(2, 2), System.Globalization.NumberStyles.HexNumber)
                        binwriter.Write(System.Convert.ToByte(a1))
                        binwriter.Write(System.Convert.ToByte(a2))
                        k += 1
                    Else
                        binwriter.Write(MethodC(k))
                    End If
                Else
                    binwriter.Write(MethodC(k))
                End If
            Next
            k = 0
            ' remainingbuff, the class attribute count and class attributes, closes the file
            ' unchanged.
            For k = 0 To remainingbuff.Count - 1
                binwriter.Write(remainingbuff(k))

            Next
            k = 0
            binwriter.Close()
            Binwriterclose = 0
            LBStatus.Content = "Class File Saved Successfully"
            MessageBox.Show("Class File Saved Successfully")
        Catch ex As Exception
            ' Each stream is closed only if its flag says it is still open; the reader flag is
            ' checked too.
            MessageBox.Show("Error!, Class File not Saved, Try Again")
            If BinReaderclose = 1 Then
                BinReader.Close()
                BinReaderclose = 0
            End If
            If Binwriterclose = 1 Then
                binwriter.Close()
                Binwriterclose = 0
            End If
            LBStatus.Content = "Error!, Class File not Saved, Try Again"
            MsgBox("Error!, Class File not Saved Successfully")
        End Try
    End Sub
    ''' <summary>
    ''' Left-pads a hex string with zeros to four digits, so "2C" becomes "002C"; a string of four
    ''' or more digits is returned unchanged. Callers split the result into two two-digit bytes.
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
    ''' Left-pads a one-digit hex string to two digits, so "A" becomes "0A"; longer input is
    ''' returned unchanged.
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
    ''' Switches to the text box and shows the general text. The import, export and loclet controls
    ''' are hidden first and then shown again only for the view that needs them; the loclet label
    ''' and box appear only when getmth is True.
    ''' </summary>
    Private Sub GN_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles GN.Checked
        DGString.Visibility = Windows.Visibility.Collapsed
        PBPre.Visibility = Windows.Visibility.Visible
        importbtn.Visibility = Windows.Visibility.Collapsed
        Exportbtn.Visibility = Windows.Visibility.Collapsed
        LbLoclet.Visibility = Windows.Visibility.Collapsed
        LocletBox.Visibility = Windows.Visibility.Collapsed
        If GN.IsChecked = True Then
            PBPre.Text = Gnread.ToString.TrimEnd()
            If getmth = True Then
                LbLoclet.Visibility = Windows.Visibility.Visible
                LocletBox.Visibility = Windows.Visibility.Visible
            Else
                LbLoclet.Visibility = Windows.Visibility.Collapsed
                LocletBox.Visibility = Windows.Visibility.Collapsed
            End If
        ElseIf CP.IsChecked = True Then
            PBPre.Text = CPread.ToString.TrimEnd()
            If getmth = True Then
                LbLoclet.Visibility = Windows.Visibility.Visible
                LocletBox.Visibility = Windows.Visibility.Visible
            Else
                LbLoclet.Visibility = Windows.Visibility.Collapsed
                LocletBox.Visibility = Windows.Visibility.Collapsed
            End If
        ElseIf UTBool = True Then
            importbtn.Visibility = Windows.Visibility.Visible
            Exportbtn.Visibility = Windows.Visibility.Visible
            LbLoclet.Visibility = Windows.Visibility.Collapsed
            LocletBox.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub

    ''' <summary>
    ''' Switches to the text box and shows the constant-pool listing, using the same branching as
    ''' GN_Checked; the loclet controls are shown only when getmth is True.
    ''' </summary>
    Private Sub CP_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CP.Checked
        DGString.Visibility = Windows.Visibility.Collapsed
        PBPre.Visibility = Windows.Visibility.Visible
        importbtn.Visibility = Windows.Visibility.Collapsed
        Exportbtn.Visibility = Windows.Visibility.Collapsed

        If GN.IsChecked = True Then
            PBPre.Text = Gnread.ToString.TrimEnd()

            If getmth = True Then
                LbLoclet.Visibility = Windows.Visibility.Visible
                LocletBox.Visibility = Windows.Visibility.Visible
            Else
                LbLoclet.Visibility = Windows.Visibility.Collapsed
                LocletBox.Visibility = Windows.Visibility.Collapsed
            End If
        ElseIf CP.IsChecked = True Then
            PBPre.Text = CPread.ToString.TrimEnd()
            If getmth = True Then
                LbLoclet.Visibility = Windows.Visibility.Visible
                LocletBox.Visibility = Windows.Visibility.Visible
            Else
                LbLoclet.Visibility = Windows.Visibility.Collapsed
                LocletBox.Visibility = Windows.Visibility.Collapsed
            End If
        ElseIf UTBool = True Then
            importbtn.Visibility = Windows.Visibility.Visible
            Exportbtn.Visibility = Windows.Visibility.Visible
            LbLoclet.Visibility = Windows.Visibility.Collapsed
            LocletBox.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub

    ''' <summary>
    ''' Shows the string grid instead of the text box. The branch below still depends on which
    ''' option is checked; the import and export buttons appear only when neither text option is
    ''' checked and the loaded file had a UTF8 entry.
    ''' </summary>
    Private Sub SO_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles SO.Checked
        DGString.Visibility = Windows.Visibility.Visible
        PBPre.Visibility = Windows.Visibility.Collapsed
        If GN.IsChecked = True Then
            PBPre.Text = Gnread.ToString.TrimEnd()
            If getmth = True Then
                LbLoclet.Visibility = Windows.Visibility.Visible
                LocletBox.Visibility = Windows.Visibility.Visible
            Else
                LbLoclet.Visibility = Windows.Visibility.Collapsed
                LocletBox.Visibility = Windows.Visibility.Collapsed
            End If
        ElseIf CP.IsChecked = True Then
            PBPre.Text = CPread.ToString.TrimEnd()
            If getmth = True Then
                LbLoclet.Visibility = Windows.Visibility.Visible
                LocletBox.Visibility = Windows.Visibility.Visible
            Else
                LbLoclet.Visibility = Windows.Visibility.Collapsed
                LocletBox.Visibility = Windows.Visibility.Collapsed
            End If
        ElseIf UTBool = True Then
            importbtn.Visibility = Windows.Visibility.Visible
            Exportbtn.Visibility = Windows.Visibility.Visible
            LbLoclet.Visibility = Windows.Visibility.Collapsed
            LocletBox.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub
    ''' <summary>
    ''' Walks the raw method bytes in MethodC to find an opcode 0x11 (sipush) whose two-byte operand
    ''' is one of seven listed values, and returns whether one was found. For each method it skips
    ''' the four two-byte header fields, passes over non-Code attributes by length, and steps
    ''' through each Code attribute's bytecode one instruction at a time using a table of operand
    ''' sizes. On a match it records the operand's offset in LocletCount and its value in LocletBox;
    ''' a later match overwrites an earlier one.
    ''' </summary>
    Private Function CheckthisMethod(ByVal Input As String) As String
        Dim ReadingBuff As Long
        Dim FoundLet As Boolean = False
        Dim FoundB As Boolean = False
        ReadingBuff = 0
        Dim hg As Long
        ' Only Code attributes are walked, so the pool index of the UTF8 entry "Code" is looked up
        ' in ArrayUTF.
        Dim CodeIndex As Long = 0
        For Each s As String() In ArrayUTF
            If s(1) = "Code" Then
                CodeIndex = CLng(s(0))
            End If
        Next
        ' The walk ends when ReadingBuff lands exactly on MethodIndex, the count of method bytes
        ' stored by ClassOpenFun, checked before each method and after each attribute, so a class
        ' with no methods or a last method with no attributes ends too. Any wrong operand size
        ' below leaves it out of step.
        Do While FoundLet = False And ReadingBuff <> MethodIndex
            System.Windows.Forms.Application.DoEvents()
            ' The four two-byte method fields are access flags, name, descriptor and attribute
            ' count; each one overwrites hg, so only the attribute count is left for the loop
            ' below.
            hg = MethodC(ReadingBuff) * 256 + MethodC(ReadingBuff + 1)
            ReadingBuff += 2
            hg = MethodC(ReadingBuff) * 256 + MethodC(ReadingBuff + 1)
            ReadingBuff += 2
            hg = MethodC(ReadingBuff) * 256 + MethodC(ReadingBuff + 1)
            ReadingBuff += 2
            hg = MethodC(ReadingBuff) * 256 + MethodC(ReadingBuff + 1)
            ReadingBuff += 2

            For k As Integer = 0 To hg - 1 Step 1

                Dim Lentoskip As Long
                ' A Code attribute is read with its layout: name index (2), length (4), max stack
                ' (2), max locals (2), code length (4), then the code bytes. This step skips the
                ' name index.
                ReadingBuff += 2
                ' Lentoskip is the attribute's four-byte length, which counts the bytes after the
                ' length field.
                Lentoskip = MethodC(ReadingBuff) * 16777216 + MethodC(ReadingBuff + 1) * 65536 + MethodC(ReadingBuff + 2) * 256 + MethodC(ReadingBuff + 3)
                ' Any other attribute (Exceptions, Signature, Deprecated, ...) is passed over by
                ' its length.
                If MethodC(ReadingBuff - 2) * 256 + MethodC(ReadingBuff - 1) <> CodeIndex Then
                    ReadingBuff += 4 + Lentoskip
                    Continue For
                End If
                Dim jvl As Integer = 0

                Dim codelengths As Long

                ' Adding 8 skips the length (4), max stack (2) and max locals (2), landing on the
                ' four-byte code length.
                ReadingBuff += 8
                codelengths = MethodC(ReadingBuff) * 16777216 + MethodC(ReadingBuff + 1) * 65536 + MethodC(ReadingBuff + 2) * 256 + MethodC(ReadingBuff + 3)
                ReadingBuff += 4
                ' jvl counts code bytes: the update at the end of the body adds the instruction's
                ' operand bytes and the For adds 1 for the opcode. For sipush at hx = 100,
                ' ReadingBuff ends at 103, jvl grows by 103 - 100 - 1 = 2, plus 1 from Next, 3
                ' bytes in all.
                For jvl = 0 To codelengths - 1
                    Dim hx As Integer
                    hx = ReadingBuff
                    Dim readingOp As Byte = MethodC(ReadingBuff)
                    ReadingBuff += 1
                    ' An opcode not listed below takes no operand bytes here; each listed opcode
                    ' moves ReadingBuff past its fixed-size operands.
                    If readingOp = &H10 Then
                        ReadingBuff += 1
                    ElseIf readingOp = &H11 Then
                        ' The operand is big-endian, and LocletCount = ReadingBuff - 2 is the
                        ' offset of its first byte in MethodC, the place Save overwrites.
                        Dim LeginWord As Long = MethodC(ReadingBuff) * 256 + MethodC(ReadingBuff + 1)
                        ReadingBuff += 2
                        If LeginWord = 2052 Then
                            LocletCount = ReadingBuff - 2
                            LocletBox.Text = "2052"
                            FoundB = True
                        ElseIf LeginWord = 1033 Then
                            LocletCount = ReadingBuff - 2
                            LocletBox.Text = "1033"
                            FoundB = True
                        ElseIf LeginWord = 1057 Then
                            LocletCount = ReadingBuff - 2
                            LocletBox.Text = "1057"
                            FoundB = True


                        ElseIf LeginWord = 1049 Then
                            LocletCount = ReadingBuff - 2
                            LocletBox.Text = "1049"
                            FoundB = True


                        ElseIf LeginWord = 1066 Then
                            LocletCount = ReadingBuff - 2
                            LocletBox.Text = "1066"
                            FoundB = True


                        ElseIf LeginWord = 16393 Then
                            LocletCount = ReadingBuff - 2
                            LocletBox.Text = "16393"
                            FoundB = True


                        ElseIf LeginWord = 14345 Then
                            LocletCount = ReadingBuff - 2
                            LocletBox.Text = "14345"
                            FoundB = True

                        End If
                    ElseIf readingOp = &H12 Then
                        ReadingBuff += 1

                    ElseIf readingOp = &H13 Then
                        ReadingBuff += 2


                    ElseIf readingOp = &H14 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &H15 Then
                        ReadingBuff += 1

                    ElseIf readingOp = &H16 Then
                        ReadingBuff += 1

                    ElseIf readingOp = &H17 Then
                        ReadingBuff += 1

                    ElseIf readingOp = &H18 Then
                        ReadingBuff += 1

                    ElseIf readingOp = &H19 Then
                        ReadingBuff += 1

                    ElseIf readingOp = &H36 Then
                        ReadingBuff += 1

                    ElseIf readingOp = &H37 Then
                        ReadingBuff += 1

                    ElseIf readingOp = &H38 Then
                        ReadingBuff += 1

                    ElseIf readingOp = &H39 Then
                        ReadingBuff += 1

                    ElseIf readingOp = &H3A Then
                        ReadingBuff += 1

                    ElseIf readingOp = &H84 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &H99 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &H9A Then
                        ReadingBuff += 2

                    ElseIf readingOp = &H9B Then
                        ReadingBuff += 2

                    ElseIf readingOp = &H9C Then
                        ReadingBuff += 2

                    ElseIf readingOp = &H9D Then
                        ReadingBuff += 2

                    ElseIf readingOp = &H9E Then
                        ReadingBuff += 2

                    ElseIf readingOp = &H9F Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HA0 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HA1 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HA2 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HA3 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HA4 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HA5 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HA6 Then
                        ReadingBuff += 2
                    ElseIf readingOp = &HA7 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HA8 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HA9 Then
                        ReadingBuff += 1

                    ElseIf readingOp = &HAA Then
                        ' For the switch opcodes 0xAA and 0xAB the walk skips zero bytes to the
                        ' first non-zero byte, then, starting one past it, steps four bytes at a
                        ' time while each step starts with a zero byte, and finally moves back one
                        ' byte.
                        Dim dfg As Byte = MethodC(ReadingBuff)
                        Do While dfg = 0
                            ReadingBuff += 1
                            dfg = MethodC(ReadingBuff)
                        Loop
                        Dim nn As Boolean = False
                        ReadingBuff += 1

                        Do While Not nn
                            dfg = MethodC(ReadingBuff)
                            If dfg = 0 Then
                                ReadingBuff += 4

                            Else
                                ReadingBuff -= 1
                                nn = True
                            End If
                        Loop


                    ElseIf readingOp = &HAB Then
                        Dim dfg As Byte = MethodC(ReadingBuff)
                        Do While dfg = 0
                            ReadingBuff += 1
                            dfg = MethodC(ReadingBuff)
                        Loop
                        Dim nn As Boolean = False
                        ReadingBuff += 1

                        Do While Not nn
                            dfg = MethodC(ReadingBuff)
                            If dfg = 0 Then
                                ReadingBuff += 4

                            Else
                                ReadingBuff -= 1
                                nn = True
                            End If
                        Loop
                    ElseIf readingOp = &HB2 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HB3 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HB4 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HB5 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HB6 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HB7 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HB8 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HB9 Then
                        ReadingBuff += 4

                    ElseIf readingOp = &HBA Then
                        ReadingBuff += 4

                    ElseIf readingOp = &HBB Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HBC Then
                        ReadingBuff += 1

                    ElseIf readingOp = &HBD Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HC0 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HC1 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HC4 Then
                        ' An instruction after wide (0xC4) takes 5 bytes when it is iinc (0x84)
                        ' and 3 otherwise, counted after the wide opcode.
                        Dim jk As Byte = MethodC(ReadingBuff)

                        If jk = &H84 Then
                            ReadingBuff += 5

                        Else

                            ReadingBuff += 3
                        End If


                    ElseIf readingOp = &HC5 Then
                        ReadingBuff += 3

                    ElseIf readingOp = &HC6 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HC7 Then
                        ReadingBuff += 2

                    ElseIf readingOp = &HC8 Then
                        ReadingBuff += 4

                    ElseIf readingOp = &HC9 Then
                        ReadingBuff += 4

                    End If
                    ' ReadingBuff - hx is the instruction's full length, opcode included; the 1
                    ' taken off is added back by Next.
                    jvl = jvl + ReadingBuff - hx - 1

                Next
                ' Skips what follows the code inside the attribute, such as the exception table
                ' and nested attributes: the body has Lentoskip bytes, of which 8 + codelengths
                ' were consumed. With Lentoskip 30 and codelengths 10, 12 bytes are skipped.
                ReadingBuff += Lentoskip - (codelengths + 8)
                If ReadingBuff = MethodIndex Then
                    FoundLet = True

                End If
            Next
        Loop

        Return FoundB
    End Function
    ''' <summary>
    ''' Turns the pool index of a Class constant into a name. The walk over ConstantPool tracks the
    ''' pool index in ReadingM, with 2 added for Long and Double. At the Class entry it reads the
    ''' name index into ReadingM1, then keeps walking. Every UTF8 entry passed, before or after
    ''' that, counts in UTFCount, so each one after it takes its own ArrayUTF row. The walk stops at
    ''' the UTF8 entry whose index equals ReadingM1, and strg holds the row taken there.
    ''' </summary>
    Private Function CheckthisClass(ByVal Input As String) As String
        Dim ReadingBuff As Long
        Dim Cntr As Boolean = False
        Dim Cntr1 As Boolean = False
        Dim ReadingM As Long
        Dim ReadingM1 As Long
        Dim strg As String = String.Empty
        ReadingBuff = 0
        ReadingM = 0
        ReadingM1 = 0
        Dim UTFCount As Long = 0
        While Cntr = False

            System.Windows.Forms.Application.DoEvents()
            ' NameofLet is the entry's tag, and ReadingM becomes the pool index of this entry.
            Dim NameofLet As Long = ConstantPool(ReadingBuff)
            ReadingM += 1
            ReadingBuff += 1
            If Cntr1 = False Then
                ' Until the target index is reached, each entry is skipped by the operand size its
                ' tag needs, and UTF8 entries are counted in UTFCount.
                If ReadingM <> CInt(Input) Then
                    If NameofLet = 7 Then

                        ReadingBuff += 2
                    ElseIf NameofLet = 9 Then

                        ReadingBuff += 4
                    ElseIf NameofLet = 10 Then

                        ReadingBuff += 4
                    ElseIf NameofLet = 11 Then

                        ReadingBuff += 4
                    ElseIf NameofLet = 8 Then

                        ReadingBuff += 2
                    ElseIf NameofLet = 3 Then

                        ReadingBuff += 4
                    ElseIf NameofLet = 4 Then

                        ReadingBuff += 4
                    ElseIf NameofLet = 5 Then

                        ' Long and Double take two pool indexes, so ReadingM moves one extra to
                        ' keep matching the index numbering.
                        ReadingBuff += 8
                        ReadingM += 1

                    ElseIf NameofLet = 6 Then

                        ReadingBuff += 8
                        ReadingM += 1
                    ElseIf NameofLet = 12 Then

                        ReadingBuff += 4
                    ElseIf NameofLet = 1 Then

                        Dim TagNo1 As Integer = ConstantPool(ReadingBuff) * 256 + ConstantPool(ReadingBuff + 1)
                        ReadingBuff += 2
                        ReadingBuff += (TagNo1)
                        UTFCount = UTFCount + 1

                    ElseIf NameofLet = 15 Then

                        ReadingBuff += 3
                    ElseIf NameofLet = 16 Then

                        ReadingBuff += 2
                    ElseIf NameofLet = 18 Then

                        ReadingBuff += 4
                    End If
                Else
                    ' At the target entry its first two operand bytes are taken as the pool index
                    ' of the name, whatever its tag.
                    Cntr1 = True
                    ReadingM1 = ConstantPool(ReadingBuff) * 256 + ConstantPool(ReadingBuff + 1)
                    ReadingBuff += 2

                End If

            Else
                ' After the target, entries are skipped the same way, and every UTF8 entry also
                ' updates strg from ArrayUTF.
                If NameofLet = 7 Then

                    ReadingBuff += 2
                ElseIf NameofLet = 9 Then

                    ReadingBuff += 4
                ElseIf NameofLet = 10 Then

                    ReadingBuff += 4
                ElseIf NameofLet = 11 Then

                    ReadingBuff += 4
                ElseIf NameofLet = 8 Then

                    ReadingBuff += 2
                ElseIf NameofLet = 3 Then

                    ReadingBuff += 4
                ElseIf NameofLet = 4 Then

                    ReadingBuff += 4
                ElseIf NameofLet = 5 Then

                    ReadingBuff += 8
                    ReadingM += 1

                ElseIf NameofLet = 6 Then

                    ReadingBuff += 8
                    ReadingM += 1
                ElseIf NameofLet = 12 Then

                    ReadingBuff += 4
                ElseIf NameofLet = 1 Then
                    Dim TagNo1 As Integer = ConstantPool(ReadingBuff) * 256 + ConstantPool(ReadingBuff + 1)
                    ReadingBuff += 2
                    ReadingBuff += (TagNo1)
                    Dim index6 As Long = 0

                    ' ArrayUTF is scanned to its UTFCount-th row, the UTF8 entry at this point in
                    ' the pool. With pool 1 Class -> 3, 2 UTF8 "A", 3 UTF8 "Foo" and Input "1":
                    ' ReadingM1 becomes 3, entry 2 sets strg to "A" from row 0, entry 3 sets strg
                    ' to "Foo" from row 1, and ReadingM = 3 ends the walk.
                    For Each s As String() In ArrayUTF
                        System.Windows.Forms.Application.DoEvents()
                        If index6 = UTFCount Then
                            strg = s(1)
                            Exit For
                        End If
                        index6 = index6 + 1
                    Next
                    UTFCount = UTFCount + 1
                    If ReadingM1 = ReadingM Then
                        Cntr = True
                    End If

                ElseIf NameofLet = 15 Then

                    ReadingBuff += 3
                ElseIf NameofLet = 16 Then

                    ReadingBuff += 2
                ElseIf NameofLet = 18 Then

                    ReadingBuff += 4
                End If

            End If
        End While

        Return strg
    End Function

    ''' <summary>
    ''' Replaces the string rows with ones read from a text file in the layout Exportbtn_Click
    ''' writes: index, §, text, §, line break per row. The rows only go into StringPreview and the
    ''' grid; nothing reaches the class until Save pairs them with UTF8 entries by their index
    ''' column, so the indexes must belong to the loaded class and be in ascending order.
    ''' </summary>
    Private Sub importbtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles importbtn.Click
        Try
            OpenFileDialog1.Filter = "Text Files|*.txt"
            OpenFileDialog1.FileName = ""

            OpenFileDialog1.ShowDialog()
            If OpenFileDialog1.FileName = "OpenFileDialog1" Or OpenFileDialog1.FileName = "" Then
                LBStatus.Content = "Import Text File"
                Exit Sub
            End If
            ' txtReaderclose = 1 lets the Catch close the reader if parsing fails.
            txtReader = New StreamReader(OpenFileDialog1.FileName)
            txtReaderclose = 1
            Dim i As Integer = 0
            Dim TextArray(,) As String
            TempArraypre.Clear()
            StringPreview.Clear()
            ArrayUTF.Clear()
            ' TextArray gets one row per byte of the file, more than it can need, since each
            ' record is at least four characters.
            ReDim TextArray(txtReader.BaseStream.Length, 1)
            TextArray(0, 0) = "Index"
            TextArray(0, 1) = "String"
            DGString.ItemsSource = TempArraypre
            Dim Tempreader As String = String.Empty
            Dim Tempreader1 As String = String.Empty
            Dim count As Integer = 1
            Dim MyUTF8Encoding As UTF8Encoding = New UTF8Encoding()
            ' i can pass the length when the last record has no line break after it.
            Do Until i >= txtReader.BaseStream.Length
                ' i counts characters read and is compared with the stream's byte length to decide
                ' when the file is done.
                Tempreader = ChrW(txtReader.Read())
                i = i + 1
                If i = txtReader.BaseStream.Length Then
                    Exit Do
                End If
                If Tempreader <> "§" Then
                    Tempreader1 += Tempreader
                End If
                ' The first § ends the index field; the inner loop then reads the text up to the
                ' next §, so a text may contain line breaks, and a § inside it would end the field
                ' early.
                If Tempreader = "§" Then
                    i = i + 1
                    TextArray(count, 0) = Tempreader1
                    Tempreader = ""
                    Tempreader1 = ""
                    Do Until Tempreader = "§"
                        Tempreader = ChrW(txtReader.Read())
                        i = i + 1
                        If Tempreader <> "§" Then
                            Tempreader1 += Tempreader
                        End If
                    Loop
                    i = i + 1
                    TextArray(count, 1) = Tempreader1
                    count = count + 1

                    Tempreader = ""
                    Tempreader1 = ""
                    ' The two Read calls skip the CR and LF that WriteLine puts after each record
                    ' on export.
                    txtReader.Read()
                    txtReader.Read()
                    i = i + 2

                End If
            Loop

            ' Each record becomes its own String() row, the shape the grid columns bind to.
            For i = 1 To count - 1
                Dim ar As String()
                ReDim ar(TextArray.GetUpperBound(1))
                For j = 0 To TextArray.GetUpperBound(1)
                    ar(j) = TextArray(i, j)
                Next
                StringPreview.Add(ar)
            Next
            StringPreview.TrimToSize()
            ' The columns indexed below were created by ClassOpenFun on the first load.
            DGString.ItemsSource = StringPreview.ToArray
            DGString.Columns(0).Width = 75
            DGString.Columns(1).Width = 310
            DGString.Columns(0).IsReadOnly = True
            txtReader.Close()
            txtReaderclose = 0
            LBStatus.Content = "Text File Saved Sussesfully"
        Catch ex As Exception
            If txtReaderclose = 1 Then
                txtReader.Close()

            End If
            txtReaderclose = 0
            LBStatus.Content = "Error! Wrong Text file"
        End Try
    End Sub

    ''' <summary>
    ''' Writes every StringPreview row as index, §, text, § and a line break, the layout
    ''' importbtn_Click parses. The target file is deleted first; StreamWriter writes UTF-8, which
    ''' the import's StreamReader reads back by default.
    ''' </summary>
    Private Sub Exportbtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Exportbtn.Click
        Try
            SaveFileDialog1.Filter = "Text Files|*.txt"
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.ShowDialog()
            If SaveFileDialog1.FileName = "" Or SaveFileDialog1.FileName = "SaveFileDialog1" Then
                LBStatus.Content = "File Name not Selected"
                Exit Sub
            Else

                ' The old file is removed so the new text fully replaces it.
                If File.Exists(SaveFileDialog1.FileName) Then
                    File.Delete(SaveFileDialog1.FileName)

                End If

                SaveDecodeFile = New StreamWriter(SaveFileDialog1.FileName)
                SaveDecodeFileclose = 1
                For Each s As String() In StringPreview
                    System.Windows.Forms.Application.DoEvents()
                    SaveDecodeFile.Write(s(0))
                    SaveDecodeFile.Write("§")
                    SaveDecodeFile.Write(s(1))
                    SaveDecodeFile.Write("§")
                    SaveDecodeFile.WriteLine()
                Next
                SaveDecodeFile.Close()
                SaveDecodeFile.Dispose()
                ' FileName is blanked so the next use of the shared dialog starts empty.
                SaveFileDialog1.FileName = ""
                SaveDecodeFileclose = 0
                LBStatus.Content = "Text File Saved Sussesfully"
                MsgBox("Text File Saved Sussesfully")
            End If
        Catch ex As Exception
            If SaveDecodeFileclose = 1 Then
                SaveDecodeFile.Close()
                SaveDecodeFile.Dispose()
                SaveFileDialog1.FileName = ""
            End If
            SaveDecodeFileclose = 0


            LBStatus.Content = "Error! File not Saved, Try Again"
            MessageBox.Show("Error! File not Saved, Try Again")
        End Try
    End Sub

    ''' <summary>
    ''' Scans the files directly in a chosen folder and lists each class file that parses with at
    ''' least one UTF8 entry and one String constant; with the filter on, only files where some UTF8
    ''' entry equals the search text exactly are listed. Each file goes through the same
    ''' ClassOpenFun as a single open, so the shared state afterwards is that of the last class file
    ''' scanned. The progress bar is moved and narrowed for the scan and put back before each exit
    ''' that follows.
    ''' </summary>
    Private Sub SltFolder_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles SltFolder.Click
        ' A filtered scan needs search text, so with an empty box the scan is refused before the
        ' folder dialog opens.
        If FilterCheck.IsChecked = True Then
            If SearchBox.Text <> "" Then
                FilterString = True
            Else
                MessageBox.Show("Search Box can not be Empty")
                Classedit.IsEnabled = True
                ListItems.Focus()
                FilterString = False
                foundSearch = False

                LBStatus.Content = "Search Box can not be Empty"
                PBarIn.Margin = New Thickness(317, 160, 0, 0)
                PBarIn.Width = 477
                Exit Sub
            End If
        End If
        ' SelectedPath is cleared first, because the dialog keeps the last path after a Cancel.
        OpenFolderDialog1.SelectedPath = ""
        OpenFolderDialog1.ShowDialog()
        If OpenFolderDialog1.SelectedPath = "" Or OpenFolderDialog1.RootFolder.ToString = "OpenFolderDialog1" Then
            LBStatus.Content = "Folder Path not Selected"
            Exit Sub
        End If

        Dim CurrentDirectory As String
        Dim CurrentDirectoryF As String
        Dim dir As IO.FileInfo
        Dim ext As String


        SourceFolder = OpenFolderDialog1.SelectedPath
        StringPreview.Clear()
        ArrayUTF.Clear()
        DGString.ItemsSource = TempArraypre
        PBPre.Text = ""
        PBarIn.Margin = New Thickness(12, 160, 0, 0)
        PBarIn.Width = 276


        TabLoad = False
        ListItems.Items.Clear()
        Classedit.IsEnabled = False
        Try
            Dim ParentItem As New TreeViewItem()
            ' The group box header shows the folder's last path part, cut to 30 characters plus "
            ' ....".
            Dim strg As String = SourceFolder.Substring(SourceFolder.LastIndexOf("\") + 1)
            If strg.Length > 30 Then
                strg = strg.Remove(30) + " ...."
            End If
            GBClass.Header = strg
            ' The root item's Tag is not a class path, so the selection handler loads nothing for
            ' it.
            ParentItem.Header = "Following Class Files Have Strings"
            ParentItem.Tag = "Following Class Files Have Strings"
            ParentItem.FontWeight = FontWeights.Bold

            ParentItem.Foreground = Brushes.White
            ListItems.Items.Add(ParentItem)

            ' Directory.GetFiles without a search option lists only files directly in the folder,
            ' not in subfolders.
            For Each dstr In IO.Directory.GetFiles(OpenFolderDialog1.SelectedPath)
                System.Windows.Forms.Application.DoEvents()

                ' tabUnload is set by the Unloaded handler while DoEvents lets events run, and it
                ' stops the scan at the next file.
                If tabUnload = True Then
                    ListItems.Items.Clear()
                    Classedit.IsEnabled = True
                    PBarIn.Margin = New Thickness(317, 160, 0, 0)
                    PBarIn.Width = 477

                    Exit Sub
                End If

                Dim chilItem As New TreeViewItem()
                CurrentDirectoryF = dstr
                ext = CurrentDirectoryF.Substring(CurrentDirectoryF.LastIndexOf(".") + 1)
                dir = New IO.FileInfo(CurrentDirectoryF)
                ' Only the extensions class, Class and CLASS are matched; other casings are passed
                ' over.
                If ext = "class" Or ext = "Class" Or ext = "CLASS" Then
                    CurrentDirectory = CurrentDirectoryF
                    ' UTBool, getmth and foundSearch are cleared for each file because
                    ' ClassOpenFun does not reset all of them on every path.
                    UTBool = False
                    getmth = False

                    foundSearch = False

                    LBStatus.Content = "Please Wait, While Scaning Folder"
                    If FilterCheck.IsChecked = True Then
                        FilterString = True
                    End If
                    ' ClassOpenFun reports its own failures with a message box and returns, so one
                    ' unreadable file does not stop the scan.
                    ClassOpenFun(CurrentDirectory)
                    If FilterString = True Then

                        If foundSearch = True Then
                            ' StringArray.Count <> 0 means the file has String constants; bold
                            ' marks files where a listed loclet operand was found, and the Tag
                            ' keeps the full path for the selection handler.
                            If UTBool = True And StringArray.Count <> 0 Then
                                chilItem.Header = dir.Name + " (" + StringPreview.Count.ToString() & " Strings)"
                                chilItem.Tag = dstr

                                If getmth = True Then
                                    chilItem.FontWeight = FontWeights.Bold
                                Else
                                    chilItem.FontWeight = FontWeights.Normal
                                End If
                                chilItem.Foreground = Brushes.Black


                                ListItems.Items.Add(chilItem)
                            End If
                            UTBool = False
                            FilterString = False
                        End If

                    Else
                        If UTBool = True And StringArray.Count <> 0 Then
                            chilItem.Header = dir.Name + " (" + StringPreview.Count.ToString() & " Strings)"
                            chilItem.Tag = dstr
                            If getmth = True Then
                                chilItem.FontWeight = FontWeights.Bold
                            Else
                                chilItem.FontWeight = FontWeights.Normal
                            End If
                            chilItem.Foreground = Brushes.Black

                            ListItems.Items.Add(chilItem)
                        End If

                        UTBool = False
                        FilterString = False
                    End If
                End If
                LBStatus.Content = "Please Wait, While Scaning Folder"

            Next
            Classedit.IsEnabled = True
            ListItems.Focus()
            FilterString = False
            foundSearch = False

            LBStatus.Content = "Folder Scaning Completed"
            ' The root item is selected once the scan ends.
            SelectItem(ListItems, ListItems.Items(0))
            PBarIn.Margin = New Thickness(317, 160, 0, 0)
            PBarIn.Width = 477
        Catch ex As Exception
            PBarIn.Margin = New Thickness(317, 160, 0, 0)
            PBarIn.Width = 477
            Classedit.IsEnabled = True
            LBStatus.Content = "Error!, Folder Scaning Termineted, Try Again"
            MsgBox("Error!, Some Class File cannot Open or Read Successfully, Try Again")
        End Try

    End Sub

    ''' <summary>
    ''' Loads the class file whose full path is in the selected item's Tag and refreshes the current
    ''' view in the same way as ClassOpen_Click, then enables Save. Any error, such as a change that
    ''' leaves no item selected, is caught and ignored.
    ''' </summary>
    Private Sub ListItems_SelectedItemChanged(sender As System.Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object)) Handles ListItems.SelectedItemChanged

        Dim currentItem As TreeViewItem = DirectCast(ListItems.SelectedItem, TreeViewItem)
        ' While TabLoad is False the change only sets it, so the first selection change after a
        ' reset or a new scan loads nothing.
        If TabLoad = False Then
            TabLoad = True

            Exit Sub
        End If
        Try
            Dim Temp, ExO As String
            Dim ext As String
            ExO = currentItem.Tag.ToString
            ' Items whose Tag has no class extension, such as the root item, are ignored.
            ext = ExO.Substring(ExO.LastIndexOf(".") + 1)
            If ext = "class" Or ext = "Class" Or ext = "CLASS" Then
                Temp = currentItem.Tag.ToString
                FileOKBool = False

                UTBool = False
                getmth = False
                Classedit.IsEnabled = False
                ClassOpenFun(Temp)

                If FileOKBool = True Then
                    DGString.ItemsSource = StringPreview.ToArray
                    DGString.Columns(0).Width = 75
                    DGString.Columns(1).Width = 310
                    DGString.Columns(0).IsReadOnly = True
                    If GN.IsChecked = True Then
                        PBPre.Text = Gnread.ToString.TrimEnd()
                        If getmth = True Then
                            LbLoclet.Visibility = Windows.Visibility.Visible
                            LocletBox.Visibility = Windows.Visibility.Visible
                        Else
                            LbLoclet.Visibility = Windows.Visibility.Collapsed
                            LocletBox.Visibility = Windows.Visibility.Collapsed
                        End If
                    ElseIf CP.IsChecked = True Then
                        PBPre.Text = CPread.ToString.TrimEnd()
                        If getmth = True Then
                            LbLoclet.Visibility = Windows.Visibility.Visible
                            LocletBox.Visibility = Windows.Visibility.Visible
                        Else
                            LbLoclet.Visibility = Windows.Visibility.Collapsed
                            LocletBox.Visibility = Windows.Visibility.Collapsed
                        End If
                    ElseIf UTBool = True Then
                        importbtn.Visibility = Windows.Visibility.Visible
                        Exportbtn.Visibility = Windows.Visibility.Visible
                        LbLoclet.Visibility = Windows.Visibility.Collapsed
                        LocletBox.Visibility = Windows.Visibility.Collapsed
                    End If
                    ClassSave.IsEnabled = True
                End If
            End If
            Classedit.IsEnabled = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Setting tabUnload makes a running folder scan clear the tree and stop at its next file.
    ''' </summary>
    Private Sub UserControl_Unloaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Unloaded

        tabUnload = True
    End Sub

    ''' <summary>
    ''' Selects item in the tree through ExpandAndSelectItem, ignores whether it was found, and
    ''' always returns Nothing.
    ''' </summary>
    Private Function SelectItem(ByVal treeView As TreeView, _
                                ByVal item As Object) As Object
        ExpandAndSelectItem(treeView, item)
        Return Nothing
    End Function


    ''' <summary>
    ''' Searches the tree depth first for an item whose ToString text equals itemToSelect's, then
    ''' selects, scrolls to and focuses it and returns True. Direct children are checked first; then
    ''' each child with items is expanded so its containers can be generated and searched, and is
    ''' put back to its earlier expanded state when the item was not under it.
    ''' </summary>
    Private Function ExpandAndSelectItem(ByVal parentContainer As ItemsControl, ByVal itemToSelect As Object) As Boolean
        For Each child As Object In parentContainer.Items
            Dim childContainer As TreeViewItem = _
                    DirectCast(parentContainer.ItemContainerGenerator.ContainerFromItem(child), TreeViewItem)
            ' Matching is by ToString text, so of two items with equal text the first is chosen; a
            ' child without a generated container is not selected.
            If child.ToString = itemToSelect.ToString And Not childContainer Is Nothing Then
                childContainer.IsSelected = True
                childContainer.BringIntoView()
                childContainer.Focus()
                Return True
            End If
        Next
        For Each child As Object In parentContainer.Items
            Dim childContainer As TreeViewItem = _
                    DirectCast(parentContainer.ItemContainerGenerator.ContainerFromItem(child), TreeViewItem)
            If Not childContainer Is Nothing And childContainer.Items.Count > 0 Then
                Dim wasExpanded As Boolean = childContainer.IsExpanded
                childContainer.IsExpanded = True
                ' Containers exist only once generation has finished, so a child whose generation
                ' is still pending is left expanded but not searched in this call.
                If childContainer.ItemContainerGenerator.Status = Primitives.GeneratorStatus.ContainersGenerated Then
                    If Not ExpandAndSelectItem(childContainer, itemToSelect) Then
                        childContainer.IsExpanded = wasExpanded
                    Else
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Turning the filter on clears the search box and enables it for a new term.
    ''' </summary>
    Private Sub FilterCheck_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles FilterCheck.Checked
        SearchBox.Text = ""
        SearchBox.IsEnabled = True

    End Sub

    ''' <summary>
    ''' Turning the filter off clears and disables the search box, so an old term is not carried
    ''' into the next filtered scan.
    ''' </summary>
    Private Sub FilterCheck_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles FilterCheck.Unchecked
        SearchBox.Text = ""
        SearchBox.IsEnabled = False

    End Sub
End Class
