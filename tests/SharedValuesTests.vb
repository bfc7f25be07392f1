''' <summary>
''' Checks that host message box styles share their numbers with Visual Basic's MsgBoxStyle, which
''' StandInHost.HostMsgBox depends on when it casts one to the other, with Question Or YesNo giving
''' 36 (32 plus 4). It also fixes English at 0 and Arabic and Hebrew at 22 and 23, the two languages
''' FolderExportPlugin passes on as right-to-left.
''' </summary>
Public Class SharedValuesTests

    <Fact>
    Public Sub HostAndPluginsShareMsgBoxStylesAndLanguagePositions()
        Assert.Equal(CInt(MsgBoxStyle.Exclamation), CInt(clsMsPlugin.IMayaExportPluginHost.MayaMsgBoxStyleEnum.Exclamation))
        Assert.Equal(CInt(MsgBoxStyle.Critical), CInt(clsMsPlugin.IMayaExportPluginHost.MayaMsgBoxStyleEnum.Critical))
        Assert.Equal(CInt(MsgBoxStyle.Information), CInt(clsMsPlugin.IMayaExportPluginHost.MayaMsgBoxStyleEnum.Information))
        Assert.Equal(CInt(MsgBoxStyle.OkCancel), CInt(clsMsPlugin.IMayaExportPluginHost.MayaMsgBoxStyleEnum.OkCancel))
        Assert.Equal(CInt(MsgBoxStyle.OkOnly), CInt(clsMsPlugin.IMayaExportPluginHost.MayaMsgBoxStyleEnum.OkOnly))
        Assert.Equal(36, CInt(clsMsPlugin.IMayaExportPluginHost.MayaMsgBoxStyleEnum.Question Or clsMsPlugin.IMayaExportPluginHost.MayaMsgBoxStyleEnum.YesNo))

        Assert.Equal(0, CInt(clsMsPlugin.IMayaExportPlugin.MayaLanguageLocaleEnum.English))
        Assert.Equal(22, CInt(clsMsPlugin.IMayaExportPlugin.MayaLanguageLocaleEnum.Arabic))
        Assert.Equal(23, CInt(clsMsPlugin.IMayaExportPlugin.MayaLanguageLocaleEnum.Hebrew))
    End Sub

End Class
