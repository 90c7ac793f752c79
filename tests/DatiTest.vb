Imports ConfigurazioneCanali
Imports GestioneUtenti
Imports Modulo_Sinottici

<Collection("Db")> _
Public Class DatiTest
    ''' <summary>
    ''' S1 with a label, a button and a webcam; S2 with no control.
    ''' </summary>
    Private Shared Function Impianto() As cSinottico()
        ' Ambiente.Sinottico names the label LP1 and binds it to P1; the button writes 2.5 to U1
        ' and the webcam shows P2, so the controls touch both groups.
        Dim s1 As cSinottico = Ambiente.Sinottico("S1", "P1")
        s1.Controls.Add(New cButtonProperties With {.Name = "B1", .Action = cButtonProp.BUTTON_ACTION.Set_Output, .OutputID = "U1", .OutputValue = 2.5})
        s1.Controls.Add(New cWebCamProperties With {.Name = "W1", .VariableID = "P2", .WebCam = cWebCamProp.WEBCAM_NUM.WebCam2})
        Return {s1, Ambiente.Sinottico("S2")}
    End Function

    <Fact> _
    Public Sub SalvataggioECaricamentoDeiSinottici()
        Ambiente.Esegui(Ambiente.Dati)
        Ambiente.Salva(Impianto())
        Dim lista As cListaSinottici = Ambiente.Carica()
        ' Assert.Equal on sequences also checks order, so synoptics and their controls must come
        ' back in the order they were saved.
        Assert.Equal({"S1", "S2"}, lista.Tipi.Keys)
        Dim controlli As List(Of cControlProperties) = lista.Tipi.Item("S1").Controls
        Assert.Equal({"LP1", "B1", "W1"}, controlli.Select(Function(c) c.Name))
        Assert.Equal("P1", CType(controlli(0), cLabelProperties).VariableID)
        Assert.Equal(2.5, CType(controlli(1), cButtonProperties).OutputValue)
        Assert.Equal(cWebCamProp.WEBCAM_NUM.WebCam2, CType(controlli(2), cWebCamProperties).WebCam)
        Assert.Empty(lista.Tipi.Item("S2").Controls)

        ' The same list is saved again after dropping S2 and changing S1's image, so the save must
        ' remove the rows of a synoptic no longer listed while keeping S1's three controls.
        lista.Tipi.Remove("S2")
        lista.Tipi.Item("S1").Immagine = "nuova.png"
        Assert.True(lista.SalvaDati(), lista.ExMessage)
        lista = Ambiente.Carica()
        Assert.Equal({"S1"}, lista.Tipi.Keys)
        Assert.Equal("nuova.png", lista.Tipi.Item("S1").Immagine)
        Assert.Equal(3, lista.Tipi.Item("S1").Controls.Count)
    End Sub

    <Fact> _
    Public Sub RifiutoDelServerLasciaIDatiComeErano()
        Ambiente.Esegui(Ambiente.Dati)
        Ambiente.Salva(Impianto())
        Dim lista As cListaSinottici = Ambiente.Carica()
        lista.Tipi.Remove("S1")
        lista.Tipi.Item("S2").Controls.Add(New cLabelProperties With {.Name = "L9"})
        ' Every insert into either table now aborts with a known message; the reload below expects
        ' S1 still there and S2 still empty, so nothing of the failed save may remain.
        Ambiente.Esegui("CREATE TRIGGER NoC BEFORE INSERT ON ConfSinottici BEGIN SELECT RAISE(ABORT, 'salvataggio rifiutato'); END;" &
                        "CREATE TRIGGER NoL BEFORE INSERT ON LabelSinottici BEGIN SELECT RAISE(ABORT, 'salvataggio rifiutato'); END")
        Try
            Assert.False(lista.SalvaDati())
            Assert.Contains("salvataggio rifiutato", lista.ExMessage)
        Finally
            ' Dropped in Finally so that later tests on the shared database can still save even
            ' when an assertion fails.
            Ambiente.Esegui("DROP TRIGGER NoC; DROP TRIGGER NoL")
        End Try
        lista = Ambiente.Carica()
        Assert.Equal({"S1", "S2"}, lista.Tipi.Keys)
        Assert.Equal(3, lista.Tipi.Item("S1").Controls.Count)
        Assert.Empty(lista.Tipi.Item("S2").Controls)

        ' With the table renamed the load must fail, return the server's message and leave Tipi
        ' empty rather than keep the synoptics read before.
        Ambiente.Esegui("ALTER TABLE ConfSinottici RENAME TO Altra")
        Try
            Assert.False(lista.CaricaDati())
            Assert.Contains("no such table: ConfSinottici", lista.ExMessage)
            Assert.Empty(lista.Tipi)
        Finally
            Ambiente.Esegui("ALTER TABLE Altra RENAME TO ConfSinottici")
        End Try
    End Sub

    <Fact> _
    Public Sub AppartenenzaAiGruppiDegliIngressi()
        Ambiente.Esegui(Ambiente.Dati)
        Dim canali As New cConfCanali With {.ConnectionString = Ambiente.ConnStr}
        Dim ingressi As New cListaIngressi With {.ConnectionString = Ambiente.ConnStr}
        ' And, not AndAlso, so both lists load even when the first fails.
        Assert.True(canali.CaricaDati() And ingressi.CaricaDati())
        Dim utente As New cUtente
        utente.Gruppi.Add("A")

        Dim misto As cSinottico = Ambiente.Sinottico("Misto", "P1", "P2", "X9")
        Dim altrui As cSinottico = Ambiente.Sinottico("Altrui", "P2")
        altrui.Controls.Add(New cWebCamProperties With {.VariableID = "P2"})
        Dim costante As New cSinottico
        costante.Controls.Add(New cLabelProperties With {.VariableID = "P2"})
        costante.Controls.Add(New cButtonProperties With {.OutputID = "U2"})

        ' The user is in group A only: misto mixes P1 of A, P2 of B and an unknown X9, while
        ' altrui has only P2; the same expected values hold whether groups come from cConfCanali
        ' or cListaIngressi.
        Assert.Equal({1, 0, 1}, {misto.Appartiene(canali, utente), altrui.Appartiene(canali, utente), costante.Appartiene(canali, utente)})
        Assert.Equal({1, 0, 1}, {misto.Appartiene(ingressi, utente), altrui.Appartiene(ingressi, utente), costante.Appartiene(ingressi, utente)})
        Assert.Equal({1, 2, 0}, {misto.AppartieneAltro(canali, utente), altrui.AppartieneAltro(canali, utente), costante.AppartieneAltro(canali, utente)})
        utente.Gruppi.Add("B")
        Assert.Equal({2, 0}, {misto.Appartiene(canali, utente), misto.AppartieneAltro(canali, utente)})
    End Sub
End Class
