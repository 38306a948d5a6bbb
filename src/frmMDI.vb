' Main MDI window that shows MFIML as a child when it loads. It ends the whole process when the
' window closes or Exit is chosen.
Imports System.Windows.Forms
Public Class frmMDI

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        End
    End Sub

    Private Sub frmMDI_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        End
    End Sub

    ''' <summary>
    ''' End here stops the process as soon as closing begins, so the FormClosed handler is never
    ''' reached.
    ''' </summary>
    Private Sub frmMDI_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        End
    End Sub

    Private Sub frmMDI_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' MdiParent is set before Show so the child opens inside this window, not as a separate
        ' top-level form.
        MFIML.MdiParent = Me
        MFIML.Show()
    End Sub

End Class
