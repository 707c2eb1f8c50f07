''' <summary>
''' Lets the user pick one construction area from a button grid and opens the editor form
''' Form_Waermebruecke_bauen for it. Each click handler follows the same sequence: it builds the
''' editor with a fixed integer code, sets a caption, shows it modally, disposes it, then closes
''' this chooser. The integer passed to the constructor is the only thing the editor receives that
''' identifies the choice. The caption is just the window title, and several captions repeat across
''' different codes. Because every handler closes this form after the editor returns, the chooser
''' serves exactly one selection per opening.
''' </summary>
Public Class Form_Waermebruecke_Bereich_Auswahl

    Private Sub Form_Waermebruecke_Bereich_Auswahl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub Button_Keller_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Keller.Click
        ' The constructor argument selects the area, here code 0. Captions alone are ambiguous:
        ' "Keller" is also used with code 101 further down. Any change to the numbering must
        ' therefore match whatever the editor does with these integers.
        Dim FormWarm As New Form_Waermebruecke_bauen(0)
        ' The caption is assigned after construction, so it overrides any title the editor's
        ' constructor may have set for itself.
        FormWarm.Text = "Keller"
        ' ShowDialog blocks until the editor closes, so the Dispose and Close calls below run only
        ' once the user is finished there.
        FormWarm.ShowDialog()
        ' A form shown with ShowDialog is hidden rather than disposed when it closes, so this
        ' explicit Dispose is what releases the editor's window resources after each use.
        FormWarm.Dispose()
        ' This closes the chooser itself regardless of how the editor was closed, so the user
        ' never comes back to the button list. Reopening this form is needed to pick another area.
        Me.Close()
    End Sub

    Private Sub Button_Bodenplatte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Bodenplatte.Click
        ' Code 1 uses the same sequence as the Keller handler. Only the integer and the caption
        ' differ from handler to handler.
        Dim FormWarm As New Form_Waermebruecke_bauen(1)
        FormWarm.Text = "Bodenplatte auf Erdreich"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Kellerdecke_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Kellerdecke.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(2)
        FormWarm.Text = "Kellerdecke"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Terrassenfenster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Terrassenfenster.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(3)
        FormWarm.Text = "Terrasse"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Bruestung_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Bruestung.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(4)
        FormWarm.Text = "Fensterbrüstung"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub


    Private Sub Button_Laibung_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Laibung.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(5)
        FormWarm.Text = "Fensterlaibung"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Sturz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Sturz.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(6)
        FormWarm.Text = "Fenstersturz"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Rollladenkasten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Rollladenkasten.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(7)
        FormWarm.Text = "Rollladenkasten"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub


    Private Sub Button_Decke_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Decke.Click
        ' Codes 0 through 14 in the first group of handlers run without gaps, one per button, in
        ' the order the handlers appear.
        Dim FormWarm As New Form_Waermebruecke_bauen(8)
        FormWarm.Text = "Geschossdecke"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Balkon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Balkon.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(9)
        FormWarm.Text = "Balkonplatte"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Pfettendach_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Pfettendach.Click
        ' Pfettendach and the following Sparrendach handler pass neighbouring codes 10 and 11.
        ' Note that the Satteldach button shows the caption "Sparrendach", so button name and
        ' title differ here.
        Dim FormWarm As New Form_Waermebruecke_bauen(10)
        FormWarm.Text = "Pfettendach"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Satteldach_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Satteldach.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(11)
        FormWarm.Text = "Sparrendach"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Flachdach_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Flachdach.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(12)
        FormWarm.Text = "Flachdach"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Ortgang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Ortgang.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(13)
        FormWarm.Text = "Ortgang"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Innenwand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Innenwand.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(14)
        ' The caption "Innenwand" also appears with code 104 below. The editor can tell the two
        ' apart only by the integer.
        FormWarm.Text = "Innenwand"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Keller_YTONG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Keller_YTONG.Click
        ' Here a second group of codes starts at 101, reusing captions from the first group.
        ' "Keller" is the same caption as code 0.
        Dim FormWarm As New Form_Waermebruecke_bauen(101)
        FormWarm.Text = "Keller"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Bodenplatte_YTONG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Bodenplatte_YTONG.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(102)
        FormWarm.Text = "Bodenplatte auf Erdreich"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Aussenwand_YTONG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Aussenwand_YTONG.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(103)
        ' Code 103 has a caption, "Aussenwand", that has no counterpart in the first group.
        FormWarm.Text = "Aussenwand"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Innenwand_YTONG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Innenwand_YTONG.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(104)
        FormWarm.Text = "Innenwand"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Haustrennwand_YTONG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Haustrennwand_YTONG.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(105)
        FormWarm.Text = "Haustrennwand"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Dachbereich_H_YTONG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Dachbereich_H_YTONG.Click
        ' The two Dachbereich handlers share one base caption, distinguished only by the
        ' parenthesised suffix and by codes 107 and 108.
        Dim FormWarm As New Form_Waermebruecke_bauen(107)
        FormWarm.Text = "Dachbereich (Holzbau)"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Dachbereich_PB_YTONG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Dachbereich_PB_YTONG.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(108)
        FormWarm.Text = "Dachbereich (Porenbeton)"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Flachdach_YTONG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Flachdach_YTONG.Click
        ' "Flachdach" is reused here with code 109, while the first group's Flachdach button
        ' passes 12.
        Dim FormWarm As New Form_Waermebruecke_bauen(109)
        FormWarm.Text = "Flachdach"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Innendaemmung_YTONG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Innendaemmung_YTONG.Click
        ' Codes 1016 and 1019 do not continue the 101-based sequence of this group. The editor
        ' receives them unchanged like any other code.
        Dim FormWarm As New Form_Waermebruecke_bauen(1016)
        FormWarm.Text = "Innendämmung"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub

    Private Sub Button_Multipor_YTONG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Multipor_YTONG.Click
        Dim FormWarm As New Form_Waermebruecke_bauen(1019)
        FormWarm.Text = "Multipor"
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.Close()
    End Sub
    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click
        ' Button17 is the only handler that closes the chooser without constructing or showing an
        ' editor, so it leaves no form to dispose.
        Me.Close()
    End Sub
End Class
