' Shows one XPPanel on a form: a click on its header collapses it, a second click expands it.
Module Program
    Sub Main()
        Dim form As New Form With {.Text = "XPPanel example"}
        Dim panel As New XPPanel.XPPanel With {.HeaderText = "Details", .Left = 10, .Top = 10}
        panel.Controls.Add(New Label With {.Text = "The panel's body.", .Left = 10, .Top = 40})
        form.Controls.Add(panel)
        Application.Run(form)
    End Sub
End Module
