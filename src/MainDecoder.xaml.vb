Class MainDecoder
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Function DecoderMain()
        Dim A As New Microsoft.VisualBasic.ApplicationServices.ApplicationBase
        Me.Title = "Decoder  " & A.Info.Version.ToString.Remove(5) & " Final Release (07062012)"
        Return Nothing
    End Function
End Class
