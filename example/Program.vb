' Starts the stand-in host with the sample plug-in: example.exe page.html [language]
Module Program

    <STAThread>
    Sub Main(ByVal args As String())
        ' args(0) is required: it is the HTML file to export.
        Dim html As String = File.ReadAllText(args(0))
        Dim eLang As clsMsPlugin.IMayaExportPlugin.MayaLanguageLocaleEnum = clsMsPlugin.IMayaExportPlugin.MayaLanguageLocaleEnum.English
        ' The optional second argument is parsed by enum name or number, such as "Hebrew" or "23";
        ' names are case-sensitive and an unknown one throws.
        If args.Length > 1 Then eLang = CType([Enum].Parse(GetType(clsMsPlugin.IMayaExportPlugin.MayaLanguageLocaleEnum), args(1)), clsMsPlugin.IMayaExportPlugin.MayaLanguageLocaleEnum)

        Dim host As New StandInHost()
        ' GetFullPath comes first, so a relative args(0) still yields an absolute folder for image
        ' lookup.
        Dim plugin As clsMsPlugin.IMayaExportPlugin = New FolderExportPlugin(Path.GetDirectoryName(Path.GetFullPath(args(0))))

        Dim mainWindow As New Form With {.Text = "msplugin example: " & Path.GetFileName(args(0)), .ClientSize = New Size(480, 240)}
        Dim menu As New MenuStrip()
        Dim item As New ToolStripMenuItem(plugin(eLang), plugin.MenuIcon)
        ' 600 is the body width handed to the host.
        AddHandler item.Click, Sub() plugin.ShowExportForm(mainWindow, host, eLang, html, 600)
        menu.Items.Add(item)
        mainWindow.Controls.Add(menu)
        mainWindow.MainMenuStrip = menu

        Application.Run(mainWindow)
        host.DeleteTempFiles()
    End Sub

End Module
