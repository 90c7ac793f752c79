Imports System.ComponentModel
Imports System.IO
Imports Modulo_Sinottici

''' <summary>
''' Each test resets the tables and drives the form through Operatore, whose answers run in the
''' order the modal windows open.
''' </summary>
<Collection("Db")> _
Public Class EditorTest
    ''' <summary>
    ''' Sets a property of the selected control as the property grid does.
    ''' </summary>
    Private Shared Sub Cambia(ByVal ed As Form, ByVal nome As String, ByVal valore As Object)
        Dim pg As PropertyGrid = Ambiente.Trova(Of PropertyGrid)(ed, "pgProprieta")
        ' Setting through the PropertyDescriptor raises no grid event, so OnPropertyValueChanged
        ' is then called with the old value, as when the user edits the grid.
        Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(pg.SelectedObject)(nome)
        Dim prima As Object = pd.GetValue(pg.SelectedObject)
        pd.SetValue(pg.SelectedObject, valore)
        Ambiente.Evento(pg, "PropertyValueChanged", New PropertyValueChangedEventArgs(pg.SelectedGridItem, prima))
    End Sub

    Private Shared Sub Trascina(ByVal c As Control, ByVal dx As Integer, ByVal dy As Integer)
        ' Press at 5,5, move by dx,dy and release there, in that order, so a drag of 100,50 should
        ' move the control by exactly that much.
        Ambiente.Mouse(c, "MouseDown", 5, 5)
        Ambiente.Mouse(c, "MouseMove", 5 + dx, 5 + dy)
        Ambiente.Mouse(c, "MouseUp", 5 + dx, 5 + dy)
    End Sub

    <Fact> _
    Public Sub SinotticoFattoNellEditorTornaUguale()
        Ambiente.Esegui(Ambiente.Dati)
        Dim sfondo As String = Path.Combine(Path.GetTempPath, "sfondo" & Guid.NewGuid.ToString("N") & ".png")
        Call New Bitmap(40, 30).Save(sfondo, Imaging.ImageFormat.Png)
        Dim f As fConfSinottici = Ambiente.ApriForm()
        Dim attivita As Integer, davanti As String = Nothing
        AddHandler f.UserActive, Sub() attivita += 1
        ' The first answer runs in the editor that Nuovo opens; pressing Sfondo... inside it opens
        ' the file dialog, which the second answer fills with the image's path.
        Dim op As New Operatore(
            Sub(ed)
                Ambiente.Trova(Of TextBox)(ed, "txtNome").Text = "Impianto"
                Ambiente.Premi(ed, "Sfondo...")
                For Each id As String In {"P1", "P2"}
                    Ambiente.Premi(ed, "Label")
                    Cambia(ed, "IsConstant", False)
                    Cambia(ed, "VariableID", id)
                Next
                Ambiente.Premi(ed, "Button")
                Cambia(ed, "Text", "Apri")
                Trascina(Ambiente.Trova(Of Control)(ed, "Button1"), 100, 50)
                ' Copy, paste twice, then undo one paste: only Button2 remains, expected 10 right
                ' and 10 below Button1, at 120,70 against 110,60.
                Ambiente.Premi(ed, "Copia")
                Ambiente.Premi(ed, "Incolla")
                Ambiente.Premi(ed, "Incolla")
                Ambiente.Premi(ed, "Annulla")
                Ambiente.Premi(ed, "WebCam")
                ' The newest control, WebCam1, is expected first among the panel's controls; its
                ' VariableID change is then undone, so it is saved empty.
                davanti = Ambiente.Trova(Of Panel)(ed, "pnlSinottico").Controls(0).Name
                Cambia(ed, "VariableID", "P1")
                Ambiente.Premi(ed, "Annulla")
                Operatore.Clic("OK")(ed)
            End Sub, Operatore.ApriFile(sfondo))
        Ambiente.Premi(f, "Nuovo")
        Ambiente.Premi(f, "Salva")

        Dim s As cSinottico = Ambiente.Carica().Tipi.Item("Impianto")
        Assert.Equal(Path.GetFileName(sfondo), s.Immagine)
        Assert.True(File.Exists(Path.Combine(Ambiente.Cartella, s.Immagine)))
        Assert.Equal({"Label1", "Label2", "Button1", "Button2", "WebCam1"}, s.Controls.Select(Function(c) c.Name))
        Dim label As cLabelProperties = s.Controls(1), pulsante As cButtonProperties = s.Controls(2)
        Assert.Equal({"P2", "False"}, {label.VariableID, label.IsConstant.ToString})
        Assert.Equal({"Apri", "110", "60"}, {pulsante.Text, pulsante.Left.ToString, pulsante.Top.ToString})
        pulsante = s.Controls(3)
        Assert.Equal({"Apri", "120", "70"}, {pulsante.Text, pulsante.Left.ToString, pulsante.Top.ToString})
        Assert.Equal("", CType(s.Controls(4), cWebCamProperties).VariableID)
        Assert.Equal("WebCam1", davanti)
        ' The editing actions must keep raising the form's UserActive event, here more than ten
        ' times.
        Assert.True(attivita > 10)
        f.Dispose()
    End Sub

    <Fact> _
    Public Sub ControlliDiAltriGruppiBloccati()
        Ambiente.Esegui(Ambiente.Dati)
        ' Only LP1 reads an input of the user's group A; LP2 reads P2 and B1 writes U2, both of
        ' group B.
        Dim s As cSinottico = Ambiente.Sinottico("Misto", "P1", "P2")
        s.Controls.Add(New cButtonProperties With {.Name = "B1", .OutputID = "U2", .Left = 50})
        Ambiente.Salva(s)
        Dim f As fConfSinottici = Ambiente.ApriForm()
        Dim stato As New List(Of String)
        Dim op As New Operatore(
            Sub(ed)
                For Each nome As String In {"LP2", "B1", "LP1"}
                    Dim c As Control = Ambiente.Trova(Of Control)(ed, nome)
                    Trascina(c, 30, 0)
                    Ambiente.Premi(ed, "Elimina")
                    ' Records whether the grid is enabled, the control's Left and whether it still
                    ' has a parent: controls of B are expected locked, neither moved nor deleted,
                    ' while LP1 moves to 30 and is deleted.
                    stato.Add(String.Join(" ", nome, Ambiente.Trova(Of PropertyGrid)(ed, "pgProprieta").Enabled, c.Left, c.Parent IsNot Nothing))
                Next
                ' Premi finds the toolbar's Annulla, which undoes LP1's deletion; Clic below finds
                ' a Button of the same text, which closes the editor.
                Ambiente.Premi(ed, "Annulla")
                stato.Add("LP1 " & (Ambiente.Trova(Of Control)(ed, "LP1").Parent IsNot Nothing))
                Operatore.Clic("Annulla")(ed)
            End Sub)
        Ambiente.Seleziona(f, "Misto")
        Ambiente.Premi(f, "Modifica")
        Assert.Equal({"LP2 False 0 True", "B1 False 50 True", "LP1 True 30 False", "LP1 True"}, stato)
        f.Dispose()
    End Sub

    <Fact> _
    Public Sub NomeVuotoOGiaUsatoRifiutato()
        Ambiente.Esegui(Ambiente.Dati)
        Ambiente.Salva(Ambiente.Sinottico("Mio"), Ambiente.Sinottico("Tuo"))
        Dim f As fConfSinottici = Ambiente.ApriForm()
        ' Windows in order: the new synoptic's editor, two message boxes each closed with OK, then
        ' the editor of Mio, where keeping its own name raises no message.
        Dim op As New Operatore(
            Sub(ed)
                FormTest.Nome(" ")(ed)
                FormTest.Nome("Tuo")(ed)
                Operatore.Clic("Annulla")(ed)
            End Sub, Operatore.Clic("OK"), Operatore.Clic("OK"), FormTest.Nome("Mio"))
        Ambiente.Premi(f, "Nuovo")
        Ambiente.Seleziona(f, "Mio")
        Ambiente.Premi(f, "Modifica")
        Assert.Equal({"Inserire il nome del sinottico.", "Esiste già un sinottico con questo nome."}, op.Messaggi)
        Assert.True(f.Modificato)
        f.Dispose()
    End Sub
End Class
