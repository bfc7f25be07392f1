Public Class clsMsPlugin

    Public Interface IMayaExportPlugin
        Sub ShowExportForm(ByVal Owner As Form, ByVal Host As IMayaExportPluginHost, ByVal eLang As MayaLanguageLocaleEnum, ByVal InitHtml As String, ByVal PhysicalBodyWidth As Integer)
        ''' <summary>
        ''' Members take values by position from English = 0, so inserting one shifts the later
        ''' values shared between host and plugins.
        ''' </summary>
        Enum MayaLanguageLocaleEnum
            English
            Italian
            Romanian
            Spanish
            Danish
            German
            French
            Portuguese
            Dutch
            Norwegian
            Greek
            Hungarian
            Polish
            Swedish
            Turkish
            Russian
            Finnish
            Bulgarian
            Chinese
            Korean
            Japanese
            Czech
            Arabic
            Hebrew
        End Enum
        ''' <summary>
        ''' Default lets callers write plugin(eLang) to get the menu caption.
        ''' </summary>
        Default ReadOnly Property MenuText(ByVal eLang As MayaLanguageLocaleEnum) As String
        ReadOnly Property MenuIcon() As Image
    End Interface


    Public Interface IMayaExportPluginHost
        Enum MayaMsgBoxStyleEnum
            ''' <summary>
            ''' Values equal the VB MsgBoxStyle constants, so an icon and a button set can be
            ''' combined, e.g. Question Or YesNo gives 32 + 4 = 36.
            ''' </summary>
            Exclamation = vbExclamation
            Critical = vbCritical
            Question = vbQuestion
            Information = vbInformation
            OkOnly = vbOKOnly
            OkCancel = vbOKCancel
            YesNo = vbYesNo
        End Enum

        Function GetProcessedHtml(ByVal sHtml As String, ByVal IsRightToLeft As Boolean, ByVal PhysicalBodyWidth As Integer) As String


        Sub TempFileAdd(ByVal File As String)


        Function HostMsgBox(ByVal Owner As System.Windows.Forms.Form, ByVal Prompt As String, ByVal Style As MayaMsgBoxStyleEnum) As MsgBoxResult

        Event ProcessImageDestination(ByVal sender As Object, ByVal e As ImageDestinationEventArgs)
        Sub Win7TaskBarProgress(ByVal Progress As Integer, ByVal Total As Integer)
        Sub Win7TaskBarInit()
        Sub Win7TaskBarReset()
        Sub Win7TaskBarIndeterminate()
    End Interface

    Public Class ImageDestinationEventArgs
        Inherits System.EventArgs

        Private _base64 As String = ""
        Private _path As String = ""
        Private _imageNumber As Integer = 0
        Private _local As Boolean = True
        Private _extension As String
        Private _hasChanged As Boolean = False
        Private _totExternalImages As Integer = 0
        Public Property Base64() As String
            Get
                Return _base64
            End Get
            Set(ByVal value As String)
                ' Base64 and FilePath are exclusive: setting one clears the other. Any set marks
                ' HasChanged, so the host can tell a handler's edit from the original values.
                _base64 = value
                _path = ""
                _hasChanged = True
            End Set
        End Property
        Public Property FilePath() As String
            Get
                Return _path
            End Get
            Set(ByVal value As String)
                _path = value
                _base64 = ""
                _hasChanged = True
            End Set
        End Property
        Public ReadOnly Property ImageNumber() As Integer
            Get
                Return _imageNumber
            End Get
        End Property

        Public ReadOnly Property Local() As Boolean
            Get
                Return _local
            End Get
        End Property

        Public ReadOnly Property Extension() As String
            Get
                Return _extension
            End Get
        End Property

        Public ReadOnly Property HasChanged() As Boolean
            Get
                Return _hasChanged
            End Get
        End Property

        Public ReadOnly Property TotExternalImages() As Integer
            Get
                Return _totExternalImages
            End Get
        End Property

        Public Property ErrorDescription() As String = ""

        ''' <summary>
        ''' sExtension must not be Nothing, as its Length is read. The constructor leaves HasChanged
        ''' False.
        ''' </summary>
        Public Sub New(ByVal iImgNum As Integer, ByVal iTotExternalImages As Integer, ByVal bLocal As Boolean, ByVal sExtension As String, ByVal sBase64 As String, ByVal sFilePath As String)
            _imageNumber = iImgNum
            _totExternalImages = iTotExternalImages
            _local = bLocal
            ' Strips exactly one leading dot, so ".png" becomes "png" and "..png" becomes ".png".
            If sExtension.Length > 0 AndAlso sExtension.Substring(0, 1) = "." Then sExtension = sExtension.Substring(1)
            _extension = sExtension
            _base64 = sBase64
            _path = sFilePath
        End Sub

        Private _cancel As Boolean = False

        Public Property Cancel() As Boolean
            Get
                Return _cancel
            End Get
            Set(ByVal value As Boolean)
                _cancel = value
                ' Any assignment, even False, marks the event as changed.
                _hasChanged = True
            End Set
        End Property
    End Class

End Class

Public Class ExportLabel
    Inherits Label

    Public Sub New()
        MyBase.New()
    End Sub

    Private _enabled As Boolean = True
    ''' <summary>
    ''' Shadows only hides the base member. Control.Enabled stays True, so the label still raises
    ''' clicks, and code holding a Label or Control reference bypasses these colours.
    ''' </summary>
    Public Shadows Property Enabled()
        Get
            Return _enabled
        End Get
        Set(ByVal value)
            _enabled = value

            If _enabled Then
                Me.Cursor = Cursors.Hand
                If _enableUseGreen Then
                    Me.BackColor = BrightGreen
                Else
                    Me.BackColor = BrightBlue
                End If

                Me.ForeColor = Color.White
            Else
                Me.Cursor = Cursors.Arrow
                Me.BackColor = Color.FromArgb(190, 190, 190)
                Me.ForeColor = Color.FromArgb(150, 150, 150)
            End If
        End Set
    End Property

    Private _enableUseGreen As Boolean = False
    Public Property EnableUseGreen() As Boolean
        Get
            Return _enableUseGreen
        End Get
        Set(ByVal value As Boolean)
            _enableUseGreen = value
            'ReactEnabled
            Me.Enabled = Not Me.Enabled
            Me.Enabled = Not Me.Enabled
        End Set
    End Property

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        ' Swallows clicks while disabled, because the base control remains enabled.
        If _enabled Then
            MyBase.OnClick(e)
        End If
    End Sub

    Private ReadOnly Property BrightGreen() As Color
        Get
            Return System.Drawing.Color.FromArgb(255, 0, 153, 0)
        End Get
    End Property

    Private ReadOnly Property BrightBlue() As Color
        Get
            Return System.Drawing.Color.FromArgb(255, 0, 102, 204)
        End Get
    End Property
End Class
