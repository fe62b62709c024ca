Namespace OBVOTIXControls

    ''' <summary>The maker's progress bar, as the status form shows it.</summary>
    Public Class OBVOTIXProgressBar
        Inherits ProgressBar
    End Class

End Namespace

Namespace Talrazo.Associates.Windows.OBVOTIX.Controls

    ''' <summary>The about-box control: picture, title, version, description and application ID.</summary>
    Public Class OBVOTIXSysInfo
        Inherits UserControl

        ''' <summary>
        ''' Zoom scales the image to fit 96 x 96 and keeps its proportions. The picture fills the
        ''' top-left corner, with the labels to its right starting at x 120.
        ''' </summary>
        Private ReadOnly picPicture As New PictureBox With {.Name = "picPicture", .Location = New Drawing.Point(12, 12), .Size = New Drawing.Size(96, 96), .SizeMode = PictureBoxSizeMode.Zoom}
        ''' <summary>
        ''' Bold 12-point text, which is why the version line is placed 32 pixels lower at y 44.
        ''' </summary>
        Private ReadOnly lblTitle As New Label With {.Name = "lblTitle", .Location = New Drawing.Point(120, 12), .AutoSize = True, .Font = New Drawing.Font("Microsoft Sans Serif", 12.0!, Drawing.FontStyle.Bold)}
        Private ReadOnly lblVersion As New Label With {.Name = "lblVersion", .Location = New Drawing.Point(120, 44), .AutoSize = True}
        Private ReadOnly lblApplicationID As New Label With {.Name = "lblApplicationID", .Location = New Drawing.Point(120, 68), .AutoSize = True}
        ''' <summary>
        ''' The description has a fixed 420 x 120 size rather than AutoSize, so long text wraps
        ''' inside the box below the picture.
        ''' </summary>
        Private ReadOnly lblDescription As New Label With {.Name = "lblDescription", .Location = New Drawing.Point(12, 120), .Size = New Drawing.Size(420, 120)}

        Public Sub New()
            ' The children exist from field initialisation, so the properties below work as soon
            ' as the control is constructed, before it is shown.
            Controls.AddRange(New Control() {picPicture, lblTitle, lblVersion, lblApplicationID, lblDescription})
        End Sub

        Public Property Picture As Drawing.Image
            Get
                Return picPicture.Image
            End Get
            Set(ByVal Value As Drawing.Image)
                picPicture.Image = Value
            End Set
        End Property

        Public Property Title As String
            Get
                Return lblTitle.Text
            End Get
            Set(ByVal Value As String)
                lblTitle.Text = Value
            End Set
        End Property

        Public Property Version As String
            Get
                ' The getter strips the prefix the setter adds, so setting "2.1" shows "Version
                ' 2.1" and reads back "2.1". Replace removes every occurrence of "Version ", not
                ' just the first.
                Return lblVersion.Text.Replace("Version ", "")
            End Get
            Set(ByVal Value As String)
                lblVersion.Text = "Version " & Value
            End Set
        End Property

        Public Property ApplicationID As String
            Get
                Return lblApplicationID.Text
            End Get
            Set(ByVal Value As String)
                ' Shown exactly as given. Title, ApplicationID and Description all pass through to
                ' their labels unchanged.
                lblApplicationID.Text = Value
            End Set
        End Property

        Public Property Description As String
            Get
                Return lblDescription.Text
            End Get
            Set(ByVal Value As String)
                lblDescription.Text = Value
            End Set
        End Property
    End Class

End Namespace
