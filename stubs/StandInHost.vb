' Stand-in for the HTML editor, the host program that loads export plug-ins and hands them
' clsMsPlugin.IMayaExportPluginHost. The editor cannot be had here; this plain host lets a plug-in run:
' it rewrites the images of the HTML through ProcessImageDestination and has no task bar.
Public Class StandInHost
    Implements clsMsPlugin.IMayaExportPluginHost

    Private ReadOnly tempFiles As New List(Of String)

    Public Event ProcessImageDestination(ByVal sender As Object, ByVal e As clsMsPlugin.ImageDestinationEventArgs) Implements clsMsPlugin.IMayaExportPluginHost.ProcessImageDestination

    ' Raises ProcessImageDestination for each <img src="...">, numbered from 1, and writes a changed
    ' image's Base64 (as a data URI) or FilePath into src. A handler's Cancel ends it with "".
    Public Function GetProcessedHtml(ByVal sHtml As String, ByVal IsRightToLeft As Boolean, ByVal PhysicalBodyWidth As Integer) As String Implements clsMsPlugin.IMayaExportPluginHost.GetProcessedHtml
        Dim images As MatchCollection = Regex.Matches(sHtml, "<img\b[^>]*?\bsrc=""([^""]*)""", RegexOptions.IgnoreCase)
        Dim external As Integer = images.Cast(Of Match)().Count(Function(m) IsExternal(m.Groups(1).Value))
        Dim result As New StringBuilder()
        Dim copied As Integer = 0
        For number As Integer = 1 To images.Count
            Dim src As Group = images(number - 1).Groups(1)
            Dim e As New clsMsPlugin.ImageDestinationEventArgs(number, external, Not IsExternal(src.Value), Path.GetExtension(src.Value), "", src.Value)
            RaiseEvent ProcessImageDestination(Me, e)
            If e.Cancel Then Return ""
            If e.HasChanged Then
                result.Append(sHtml, copied, src.Index - copied)
                result.Append(If(e.Base64 <> "", "data:image/" & e.Extension & ";base64," & e.Base64, e.FilePath))
                copied = src.Index + src.Length
            End If
        Next
        result.Append(sHtml, copied, sHtml.Length - copied)
        Return String.Format("<div dir=""{0}"" style=""width:{1}px"">{2}</div>", If(IsRightToLeft, "rtl", "ltr"), PhysicalBodyWidth, result)
    End Function

    Private Shared Function IsExternal(ByVal src As String) As Boolean
        Return Regex.IsMatch(src, "^https?://", RegexOptions.IgnoreCase)
    End Function

    Public Sub TempFileAdd(ByVal File As String) Implements clsMsPlugin.IMayaExportPluginHost.TempFileAdd
        tempFiles.Add(File)
    End Sub

    ' Called when the example ends.
    Public Sub DeleteTempFiles()
        For Each name As String In tempFiles
            If IO.File.Exists(name) Then IO.File.Delete(name)
        Next
    End Sub

    Public Function HostMsgBox(ByVal Owner As Form, ByVal Prompt As String, ByVal Style As clsMsPlugin.IMayaExportPluginHost.MayaMsgBoxStyleEnum) As MsgBoxResult Implements clsMsPlugin.IMayaExportPluginHost.HostMsgBox
        Return MsgBox(Prompt, CType(Style, MsgBoxStyle))
    End Function

    Public Sub Win7TaskBarInit() Implements clsMsPlugin.IMayaExportPluginHost.Win7TaskBarInit
        Console.WriteLine("task bar init")
    End Sub

    Public Sub Win7TaskBarProgress(ByVal Progress As Integer, ByVal Total As Integer) Implements clsMsPlugin.IMayaExportPluginHost.Win7TaskBarProgress
        Console.WriteLine("progress {0} of {1}", Progress, Total)
    End Sub

    Public Sub Win7TaskBarIndeterminate() Implements clsMsPlugin.IMayaExportPluginHost.Win7TaskBarIndeterminate
        Console.WriteLine("progress indeterminate")
    End Sub

    Public Sub Win7TaskBarReset() Implements clsMsPlugin.IMayaExportPluginHost.Win7TaskBarReset
        Console.WriteLine("task bar reset")
    End Sub
End Class
