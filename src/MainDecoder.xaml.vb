Class MainDecoder
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Function DecoderMain()
        Dim A As New Microsoft.VisualBasic.ApplicationServices.ApplicationBase
        Me.Title = "Decoder  " & A.Info.Version.ToString(3) & " Final Release (07062012)"
        frame1.Content = New BintoText
        frame2.Content = New TexttoBin
        frame3.Content = New MergeUClangpk
        frame4.Content = New Resources
        frame5.Content = New Translation
        frame6.Content = New Editors
        frame7.Content = New ClassEditor
        Return Nothing
    End Function
End Class
