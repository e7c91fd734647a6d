''' <summary>
''' Offers to send the text held in Report by email. The email button passes it as the body of a
''' mailto URI through OpenEmail and then closes the form, while the other button only closes it.
''' Report should be set before the form is shown.
''' </summary>
Public Class ZenrodorSucks
    Inherits System.Windows.Forms.Form

#Region "member variables"
    ''' <summary>
    ''' This stays Nothing until Report is set, and VB compares Nothing as equal to "", so OpenEmail
    ''' then leaves the body out.
    ''' </summary>
    Private m_strReport As String

#End Region

#Region "properties"
    Public Property Report() As String
        Get
            Return m_strReport
        End Get
        Set(ByVal Value As String)
            m_strReport = Value
        End Set
    End Property

#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Form Events"
    Private Sub btnNoThanks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNoThanks.Click
        Me.Close()
    End Sub
    Private Sub btnEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEmail.Click
        ' OpenEmail's result is ignored, so the form closes even when no mail client could be
        ' started.
        Me.OpenEmail("jordan@mail.example", "Error Report from DS System UpTime Plugin", m_strReport)
        Me.Close()
    End Sub
#End Region

#Region "Email Method"
    Public Function OpenEmail(ByVal EmailAddress As String, Optional ByVal Subject As String = "", Optional ByVal Body As String = "") As Boolean

        Dim retVal As Boolean = True
        Dim strEmail As String = EmailAddress

        If LCase(Strings.Left(strEmail, 7)) <> "mailto:" Then
            strEmail = "mailto:" & strEmail
        End If
        If Subject <> "" Then
            strEmail = strEmail & "?subject=" & Uri.EscapeDataString(Subject)
        End If
        If Body <> "" Then
            strEmail = strEmail & IIf(Subject = "", "?", "&") & "body=" & Uri.EscapeDataString(Body)
        End If

        Try
            System.Diagnostics.Process.Start(strEmail)
        Catch
            ' do nothing right now if we can't fire an email from here
            retVal = False
        End Try
        Return retVal
    End Function
#End Region

End Class
