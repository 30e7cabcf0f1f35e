''' <summary>
''' Shows a window containing one 250-pixel-wide tFontCombo until it closes.
''' </summary>
Module Program

    <STAThread>
    Sub Main()
        Dim window As New Form
        window.Text = "tFontCombo"
        window.Controls.Add(New tFontCombo With {.Width = 250})
        Application.Run(window)
    End Sub

End Module
