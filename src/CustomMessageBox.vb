''' <summary>
''' Shows a modal dialog with the message above a row of buttons, one per option string, and returns
''' the caption of the button clicked. The module-level result field carries the choice from the
''' click handler back to Show.
''' </summary>
Public Module CustomMessageBox
    Dim result As String

    Public Function Show(options As IEnumerable(Of String),
               Optional message As String = "",
               Optional title As String = "") As String
        ' Reset on every call so that closing the window without a click returns "Cancel" rather
        ' than an earlier choice.
        result = "Cancel"
        Dim dlg As New Form() With {.Text = title}
        Dim panel As New TableLayoutPanel() With {.ColumnCount = 1, .RowCount = 2}
        Dim buttons As New FlowLayoutPanel()
        Dim lbl As New Label() With {.Text = message}
        dlg.Controls.Add(panel)
        panel.Dock = DockStyle.Fill
        panel.Controls.Add(lbl)
        lbl.Dock = DockStyle.Fill
        panel.Controls.Add(buttons)
        buttons.Dock = DockStyle.Fill

        For Each s In options
            Dim btn As New Button() With {.Text = s}
            buttons.Controls.Add(btn)
            AddHandler btn.Click, Sub(sender As Object, e As EventArgs)
                                      ' The caption itself is returned, so an option named
                                      ' "Cancel" looks the same as closing the window.
                                      result = CType(sender, Button).Text
                                      dlg.Close()
                                  End Sub
        Next

        dlg.FormBorderStyle = FormBorderStyle.FixedDialog
        dlg.Height = 100
        ' Blocks until a button or the close box ends the dialog.
        dlg.ShowDialog()
        dlg.Dispose()
        Return result
    End Function
End Module
