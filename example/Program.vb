' Hosts the control on a dark form: <percent> <file name> [<back image> <fore image>]
Module Program
    Sub Main(args As String())
        Dim form As New Form With {.BackColor = Color.FromArgb(32, 36, 48), .ClientSize = New Size(320, 60)}
        Dim bar As New HorizontalProgressOverlayControl With {
            .ProgressPercent = CInt(args(0)),
            .CurrentFileName = args(1),
            .Location = New Point(10, 10),
            .Size = New Size(300, 40)}
        If args.Length > 3 Then
            bar.BarBackImage = Image.FromFile(args(2))
            bar.BarForeImage = Image.FromFile(args(3))
        End If
        form.Controls.Add(bar)
        Application.Run(form)
    End Sub
End Module
