''' <summary>
''' The example host: a form with one ProgressBarEx and a button that steps it.
''' </summary>
Module Program
    Sub Main()
        Dim form As New Form() With {.Text = "ProgressBarEx", .Width = 260, .Height = 110}
        Dim bar As New ProgressBarEx() With {.Left = 12, .Top = 12, .Width = 220}
        Dim stepButton As New Button() With {.Text = "Step", .Left = 12, .Top = 42}
        AddHandler stepButton.Click, Sub() bar.PerformStep()
        form.Controls.Add(bar)
        form.Controls.Add(stepButton)
        Application.Run(form)
    End Sub
End Module
