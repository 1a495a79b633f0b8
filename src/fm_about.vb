Public Class fm_about

    ' Okno "O programie"; nikt nie przekazuje True, więc parametr niczego nie zmienia.
    Public Sub init(ByVal tryb As Boolean)
        lb_wersja.Text = "Wersja: " & Form1.reg_proj_Wersja
        lb_licencja.Text = "Licencja: " & Form1.licnazwa
        Me.ShowDialog()
    End Sub

End Class
