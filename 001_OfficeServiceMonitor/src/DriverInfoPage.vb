Public Class DriverInfoPage

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Fills the labels at once.
    ''' </summary>
    Public Sub New(ByVal filename As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.updateInfo(filename)
    End Sub
    Public Sub updateInfo(ByVal name As String)
        Dim ver As System.Diagnostics.FileVersionInfo
        ' A missing file throws here, before any label changes.
        ver = System.Diagnostics.FileVersionInfo.GetVersionInfo(name)
        Label11.Text = ver.CompanyName
        Label12.Text = ver.ProductName
        Label13.Text = ver.FileDescription
        g_FileName.Text = ver.FileName
        Label15.Text = ver.FileVersion
        Label16.Text = ver.InternalName
        Label17.Text = ver.OriginalFilename
        Label18.Text = ver.LegalCopyright
        Label19.Text = ver.LegalTrademarks
        Label20.Text = ver.Comments
        ' Label20 ends up holding the creation date, replacing the version comments written just
        ' above.
        Label20.Text = System.IO.Directory.GetCreationTime(name).ToString

    End Sub

End Class
