''' <summary>
''' The start window: shown once a protected file is opened, with that file's title as caption.
''' </summary>
Public Class frmStart
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The name of the thread's UI culture, which GetRes answers in.
    ''' </summary>
    Public Property Language() As String
        Get
            Return Threading.Thread.CurrentThread.CurrentUICulture.Name
        End Get
        Set(ByVal Value As String)
            Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(Value)
        End Set
    End Property

    Private Sub frmStart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SessionTitle = Data.Header.Substring(0, Data.Header.IndexOf(vbCrLf))
        Me.Text = SessionTitle
    End Sub

End Class
