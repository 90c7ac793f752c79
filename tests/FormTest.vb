Imports System.IO
Imports ClassiBase
Imports Modulo_Sinottici

''' <summary>
''' The "Db" collection is shared with ProprietaTest, and xUnit never runs tests of one collection
''' in parallel, so these tests can reset and reuse the same database through Ambiente without
''' interfering.
''' </summary>
<Collection("Db")> _
Public Class FormTest
    ''' <summary>
    ''' Reads the first cell of every grid row as text, in the order the grid shows them, so the
    ''' expected arrays also check the sort order.
    ''' </summary>
    Private Shared Function Nomi(ByVal f As Form) As String()
        Return Ambiente.Righe(f).Select(Function(r) CStr(r.Cells(0).Value)).ToArray
    End Function

    ''' <summary>
    ''' One flag per row, in grid order: True where the first cell is painted LightGray, the mark
    ''' the form gives a synoptic the user may not change.
    ''' </summary>
    Private Shared Function Grigie(ByVal f As Form) As Boolean()
        Return Ambiente.Righe(f).Select(Function(r) r.Cells(0).Style.BackColor = Color.LightGray).ToArray
    End Function

    ''' <summary>
    ''' In the editor: sets the name and clicks OK.
    ''' </summary>
    Public Shared Function Nome(ByVal testo As String) As Action(Of Form)
        ' The returned callback is handed to Operatore, which runs it on the editor dialog; the
        ' text is set before OK so the dialog closes with that name.
        Return Sub(ed)
                   Ambiente.Trova(Of TextBox)(ed, "txtNome").Text = testo
                   Operatore.Clic("OK")(ed)
               End Sub
    End Function

    <Fact> _
    Public Sub ElencoGrigioEDivietiPerGruppi()
        Ambiente.Esegui(Ambiente.Dati)
        ' Only "Altrui", whose sole point P2 is outside the user's groups, comes out grey; "Misto"
        ' mixes P1 and P2 and stays editable in the list, yet deleting it is still refused below.
        Ambiente.Salva(Ambiente.Sinottico("Mio", "P1"), Ambiente.Sinottico("Altrui", "P2"), Ambiente.Sinottico("Misto", "P1", "P2"))
        Dim f As fConfSinottici = Ambiente.ApriForm()
        Assert.Equal({"Altrui", "Mio", "Misto"}, Nomi(f))
        Assert.Equal({True, False, False}, Grigie(f))

        ' Operatore answers dialogs in the order given and records their texts, so the two OKs
        ' dismiss the two refusal messages.
        Dim op As New Operatore(Operatore.Clic("OK"), Operatore.Clic("OK"))
        Ambiente.Seleziona(f, "Altrui")
        Ambiente.Premi(f, "Modifica")
        Ambiente.Seleziona(f, "Misto")
        Ambiente.Premi(f, "Elimina")
        Assert.Equal(2, op.Messaggi.Count)
        Assert.EndsWith("Impossibile modificarlo", op.Messaggi(0))
        Assert.EndsWith("Impossibile eliminarlo", op.Messaggi(1))
        ' Both refusals leave the list at three rows and the form unmodified.
        Assert.Equal(3, Nomi(f).Length)
        Assert.False(f.Modificato)

        ' Emptying Gruppi and reloading removes every grey row, so the restriction comes from that
        ' table's content.
        Ambiente.Esegui("DELETE FROM Gruppi")
        f.CaricaDati()
        Assert.Equal({False, False, False}, Grigie(f))
        f.Dispose()
    End Sub

    <Fact> _
    Public Sub NuovoCopiaModificaEliminaESalva()
        Ambiente.Esegui(Ambiente.Dati)
        Ambiente.Salva(Ambiente.Sinottico("Mio", "P1"))
        Dim f As fConfSinottici = Ambiente.ApriForm()
        ' The answers are used in order: name for the new synoptic, name for the copy, new name
        ' when editing "Mio", then Yes to confirm deleting "Nuovo".
        Dim op As New Operatore(Nome("Nuovo"), Nome("Copia"), Nome("Rinominato"), Operatore.Clic("Yes"))
        Ambiente.Premi(f, "Nuovo")
        Ambiente.Seleziona(f, "Mio")
        Ambiente.Premi(f, "Copia")
        Ambiente.Seleziona(f, "Mio")
        Ambiente.Premi(f, "Modifica")
        Ambiente.Seleziona(f, "Nuovo")
        Ambiente.Premi(f, "Elimina")
        ' Sorted before comparing because only the surviving set matters here, not its grid order.
        Assert.Equal({"Copia", "Rinominato"}, Nomi(f).OrderBy(Function(n) n))
        Assert.True(f.Modificato)

        Ambiente.Premi(f, "Salva")
        Assert.False(f.Modificato)
        Dim lista As cListaSinottici = Ambiente.Carica()
        Assert.Equal({"Copia", "Rinominato"}, lista.Tipi.Keys)
        ' The copy carries over the control LP1 that "Mio" was built with.
        Assert.Equal({"LP1"}, lista.Tipi.Item("Copia").Controls.Select(Function(c) c.Name))
        f.Dispose()
    End Sub

    <Fact> _
    Public Sub ChiusuraConModificheNonSalvateChiede()
        Ambiente.Esegui(Ambiente.Dati)
        Ambiente.Salva(Ambiente.Sinottico("Mio"), Ambiente.Sinottico("Tuo"))
        Dim f As fConfSinottici = Ambiente.ApriForm()
        ' Yes confirms the deletion, Cancel at the first close prompt keeps the form open with
        ' nothing saved, and Yes at the second close saves before disposing.
        Dim op As New Operatore(Operatore.Clic("Yes"), Operatore.Clic("Cancel"), Operatore.Clic("Yes"))
        Ambiente.Seleziona(f, "Mio")
        Ambiente.Premi(f, "Elimina")
        f.Close()
        Assert.True(f.Visible)
        Assert.Equal({"Mio", "Tuo"}, Ambiente.Carica().Tipi.Keys)
        f.Close()
        Assert.True(f.IsDisposed)
        Assert.True(f.ExitSalva)
        Assert.Equal({"Tuo"}, Ambiente.Carica().Tipi.Keys)
        Assert.Equal(3, op.Messaggi.Count)
    End Sub

    <Fact> _
    Public Sub UpdateLanguageTraduceIlForm()
        Ambiente.Esegui(Ambiente.Dati)
        Ambiente.Salva(Ambiente.Sinottico("Mio"))
        Dim file As String = Path.GetTempFileName()
        System.IO.File.WriteAllText(file, String.Join(vbLf, "[fConfSinottici]", "Title=Synoptics setup", "Menu=Synoptics", "dgwSinotticiCol1=Name",
            "[fCollPlus]", "Elimina=Delete", "[fConfSinotticiClass]", "ElSin=Delete the synoptic?"), Text.Encoding.UTF8)
        Dim f As fConfSinottici = Ambiente.ApriForm()
        ' Column 1 has no key in the file, so its header keeps "Immagine"; the Elimina button text
        ' comes from section fCollPlus and the prompt from fConfSinotticiClass.
        f.UpdateLanguage(New cLanguage(file))
        Dim griglia As DataGridView = Ambiente.Trova(Of DataGridView)(f, "dgwSinottici")
        Assert.Equal({"Synoptics setup", "Synoptics", "Name", "Immagine"}, {f.Text, f.BaseMenuItem.Text, griglia.Columns(0).HeaderText, griglia.Columns(1).HeaderText})

        Dim op As New Operatore(Operatore.Clic("No"))
        ' The button is now found by its translated text, and No leaves the synoptic in place.
        Ambiente.Premi(f, "Delete")
        Assert.Equal({"Delete the synoptic?"}, op.Messaggi)
        f.Dispose()
    End Sub
End Class
