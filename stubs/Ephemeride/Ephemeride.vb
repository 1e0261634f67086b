' Stand-in for Ephemeride: one empty window titled Ephemeride.
Module Ephemeride
    Sub Main()
        Windows.Forms.Application.Run(New Windows.Forms.Form With {.Text = "Ephemeride"})
    End Sub
End Module
