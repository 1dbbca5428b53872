Public Class StartTests

  <Fact>
  Public Sub TheWindowOpensWithItsControls()
    Run(Sub(form, dialogs)
          Assert.Equal("selvelor codec v17 Update 1", form.Text)
          Assert.NotNull(form.Icon)
          Assert.NotNull(form.imag.Image)
          For Each control As Control In {form.charger, form.loadQTMovie, form.adressevideo, form.tol, form.CheckBox1, form.compression, form.Reset, form.abort, form.barretotal, form.imag}
            Assert.True(control.Visible, control.Name)
          Next
          Assert.False(form.QTMovie.Visible)
          Assert.False(form.compression.Enabled)
        End Sub)
  End Sub

End Class
