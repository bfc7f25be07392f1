' A sample export plug-in: exports the HTML, with copies of its local images, to a folder.
Public Class FolderExportPlugin
    Implements clsMsPlugin.IMayaExportPlugin

    ' Local images are relative to the HTML file, which lies in this folder.
    Private ReadOnly htmlFolder As String

    ''' <summary>
    ''' Export resolves each local image src against this folder, so it must be where the HTML was
    ''' loaded from; Program passes the directory of the HTML file's full path.
    ''' </summary>
    Public Sub New(ByVal htmlFolder As String)
        Me.htmlFolder = htmlFolder
    End Sub

    ''' <summary>
    ''' Default property, so Program reads it as plugin(eLang); every language but Italian gets the
    ''' English caption.
    ''' </summary>
    Default Public ReadOnly Property MenuText(ByVal eLang As clsMsPlugin.IMayaExportPlugin.MayaLanguageLocaleEnum) As String Implements clsMsPlugin.IMayaExportPlugin.MenuText
        Get
            If eLang = clsMsPlugin.IMayaExportPlugin.MayaLanguageLocaleEnum.Italian Then Return "Esporta in una cartella"
            Return "Export to a folder"
        End Get
    End Property

    Public ReadOnly Property MenuIcon() As Image Implements clsMsPlugin.IMayaExportPlugin.MenuIcon
        Get
            Dim icon As New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(icon)
                g.FillRectangle(Brushes.Goldenrod, 1, 4, 14, 10)
                g.FillRectangle(Brushes.DarkGreen, 6, 1, 4, 9)
            End Using
            Return icon
        End Get
    End Property

    Public Sub ShowExportForm(ByVal Owner As Form, ByVal Host As clsMsPlugin.IMayaExportPluginHost, ByVal eLang As clsMsPlugin.IMayaExportPlugin.MayaLanguageLocaleEnum, ByVal InitHtml As String, ByVal PhysicalBodyWidth As Integer) Implements clsMsPlugin.IMayaExportPlugin.ShowExportForm
        Dim form As New Form With {.Text = MenuText(eLang), .ClientSize = New Size(360, 80), .StartPosition = FormStartPosition.CenterParent}
        Dim folderBox As New TextBox With {.Location = New Point(10, 10), .Width = 340}
        Dim exportButton As New ExportLabel With {.Text = "Export", .Location = New Point(250, 45), .Size = New Size(100, 25), .TextAlign = ContentAlignment.MiddleCenter, .EnableUseGreen = True}
        exportButton.Enabled = False
        ' Enabled only while the box holds text, so Export never runs with an empty folder.
        AddHandler folderBox.TextChanged, Sub() exportButton.Enabled = folderBox.Text <> ""
        ' Only Arabic and Hebrew are passed on as right-to-left.
        AddHandler exportButton.Click, Sub() Export(form, Host, folderBox.Text, InitHtml, eLang = clsMsPlugin.IMayaExportPlugin.MayaLanguageLocaleEnum.Arabic OrElse eLang = clsMsPlugin.IMayaExportPlugin.MayaLanguageLocaleEnum.Hebrew, PhysicalBodyWidth)
        form.Controls.Add(folderBox)
        form.Controls.Add(exportButton)
        form.ShowDialog(Owner)
    End Sub

    Private Sub Export(ByVal form As Form, ByVal host As clsMsPlugin.IMayaExportPluginHost, ByVal folder As String, ByVal html As String, ByVal isRightToLeft As Boolean, ByVal width As Integer)
        ' The progress total counts every case-insensitive "<img" tag start, local or external, so
        ' one local and one http image give 2.
        Dim total As Integer = Regex.Matches(html, "<img\b", RegexOptions.IgnoreCase).Count
        ' The handler sets this together with Cancel; a non-Nothing value after GetProcessedHtml
        ' means nothing is written and only the last failure is reported.
        Dim failed As clsMsPlugin.ImageDestinationEventArgs = Nothing
        Dim copyImage As clsMsPlugin.IMayaExportPluginHost.ProcessImageDestinationEventHandler =
            Sub(sender As Object, e As clsMsPlugin.ImageDestinationEventArgs)
                ' External images are left unchanged, so the host keeps their src.
                If Not e.Local Then Return
                Dim source As String = Path.Combine(htmlFolder, e.FilePath)
                If Not File.Exists(source) Then
                    e.ErrorDescription = "Image not found: " & e.FilePath
                    e.Cancel = True
                    failed = e
                    Return
                End If
                ' Copies flat under the bare file name, overwriting. For example, src "img/a.png"
                ' with htmlFolder C:\site copies C:\site\img\a.png to folder\a.png, and src
                ' becomes "a.png" so it resolves beside index.html.
                File.Copy(source, Path.Combine(folder, Path.GetFileName(source)), True)
                e.FilePath = Path.GetFileName(source)
                host.Win7TaskBarProgress(e.ImageNumber, total)
            End Sub

        ' The folder must exist before the host raises events, since the handler copies into it.
        Directory.CreateDirectory(folder)
        ' The handler is attached only for this one call and removed afterwards, so repeated
        ' exports do not stack handlers on the shared host.
        AddHandler host.ProcessImageDestination, copyImage
        host.Win7TaskBarInit()
        Dim result As String = host.GetProcessedHtml(html, isRightToLeft, width)
        host.Win7TaskBarReset()
        RemoveHandler host.ProcessImageDestination, copyImage

        If failed IsNot Nothing Then
            host.HostMsgBox(form, failed.ErrorDescription, clsMsPlugin.IMayaExportPluginHost.MayaMsgBoxStyleEnum.Exclamation)
        Else
            ' The output is always index.html, replacing any earlier export in that folder.
            File.WriteAllText(Path.Combine(folder, "index.html"), result)
            host.HostMsgBox(form, "Exported to " & Path.Combine(folder, "index.html"), clsMsPlugin.IMayaExportPluginHost.MayaMsgBoxStyleEnum.Information)
        End If
    End Sub
End Class
