' Collects a password in a masked text box and closes the dialog from a toolbar, keeping the typed
' text in TextBox1 or clearing it on cancel. Two buttons replay toolbar clicks. A timer and the
' Enter event keep focus on the text box. A context menu writes the chosen culture to
' modMain.StartForm.Language.
Option Strict Off
Option Explicit On

Public Class frmPass
    Inherits System.Windows.Forms.Form

#Region " Vom Windows Form Designer generierter Code "

    ''' <summary>
    ''' The Paint handler is attached here by hand, since frmPass_Paint has no Handles clause.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu

        AddHandler MyBase.Paint, AddressOf frmPass_Paint
    End Sub

#End Region

    Private Sub frmPass_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.PasswordChar = "٠"
        TextBox1.Focus()

        ' Only these two culture strings tick an item; any other Language value leaves both
        ' unchecked.
        If modMain.StartForm.Language = "de-DE" Then MenuItem1.Checked = True
        If modMain.StartForm.Language = "en-US" Then MenuItem2.Checked = True

    End Sub

    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        ' Cases go by the pressed button's ImageIndex, not by its position in the toolbar.
        Select Case e.Button.ImageIndex
            Case 0 'Anmelden
                ' An empty password keeps the dialog open with a message; any non-empty text
                ' closes it with the text left in place.
                If TextBox1.Text = "" Then
                    MsgBox(modMain.GetRes("fP1"), MsgBoxStyle.Information)
                Else
                    Me.Close()
                End If
            Case 1 'Abbrechen
                ' Clearing before closing leaves TextBox1 empty, which marks a cancel.
                TextBox1.Text = ""
                Me.Close()
            Case 2 'Sprache
                ContextMenu1.Show(ToolBar1, New Point(0, ToolBar1.ButtonSize.Height))
        End Select
    End Sub

    Private Sub frmPass_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        TextBox1.Focus()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Replays a click on Buttons(1); which case runs depends on that button's ImageIndex.
        Dim e2 As New System.Windows.Forms.ToolBarButtonClickEventArgs(ToolBar1.Buttons(1))
        ToolBar1_ButtonClick(Nothing, e2)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim e2 As New System.Windows.Forms.ToolBarButtonClickEventArgs(ToolBar1.Buttons(2))
        ToolBar1_ButtonClick(Nothing, e2)
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        TextBox1.Focus()
    End Sub


    Private Sub frmPass_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The dialog draws its own raised frame inside its border.
        ControlPaint.DrawBorder3D(e.Graphics, Me.ClientRectangle, Border3DStyle.Raised)
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        ' The two items act as radio buttons, and the choice goes straight to StartForm.Language.
        MenuItem1.Checked = True
        MenuItem2.Checked = False
        modMain.StartForm.Language = "de-DE"
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        MenuItem2.Checked = True
        MenuItem1.Checked = False
        modMain.StartForm.Language = "en-US"
    End Sub

End Class
