Imports System.IO
Imports ClassiBase
Imports Modulo_Sinottici

''' <summary>
''' Shares the "Db" collection with FormTest, so these tests never run in parallel with the form
''' tests.
''' </summary>
<Collection("Db")> _
Public Class ProprietaTest
    <Fact> _
    Public Sub ControlliTornanoDaSerializzazioneECoppie()
        ' Each control kind is built with non-default values, so a property lost anywhere in the
        ' round trip shows up as a mismatch.
        Dim label As New cLabelProp With {.Name = "L1", .Text = "Temperatura", .Left = 5, .Top = 6, .BackColor = Color.Blue, .AlarmColor = Color.Orange}
        label.VariableField = cLabelProp.VARIABLE_FIELD.UM
        Dim pulsante As New cButtonProp With {.Name = "B1", .Text = "Apri", .Synoptic = "Altro", .Action = cButtonProp.BUTTON_ACTION.Set_Output, .OutputID = "U1", .OutputValue = 2.5, .Width = 90}
        Dim webcam As New cWebCamProp With {.Name = "W1", .VariableID = "P2", .WebCam = cWebCamProp.WEBCAM_NUM.WebCam2, .Height = 70}
        Dim s As New cSinottico With {.Descrizione = "S", .Immagine = "s.png"}
        ' CloneToProperties turns each control into its property form before it joins the
        ' synoptic, which is what gets serialized.
        For Each p As cControlProp In {label, pulsante, webcam}
            s.Controls.Add(p.CloneToProperties())
        Next

        ' The synoptic goes through Serialize and Deserialize, then CloneToCouple turns each
        ' property object back into a control type; the casts by position rely on the list order
        ' surviving the round trip.
        Dim letto As cSinottico = CType(Deserialize(Serialize(s)), cSinottico)
        Dim coppie As List(Of Object) = letto.Controls.Select(Function(c) CType(c, Object).CloneToCouple()).ToList
        Dim l As cLabelProp = coppie(0), b As cButtonProp = coppie(1), w As cWebCamProp = coppie(2)
        ' Colors are compared through ToArgb strings so that every value fits in one string array.
        Assert.Equal({"Temperatura", "5", "6", Color.Blue.ToArgb.ToString, Color.Orange.ToArgb.ToString, "UM"}, {l.Text, l.Left.ToString, l.Top.ToString, l.BackColor.ToArgb.ToString, l.AlarmColor.ToArgb.ToString, l.VariableField.ToString})
        ' InvariantCulture keeps "2.5" independent of the machine's decimal separator.
        Assert.Equal({"B1", "Apri", "Altro", "Set_Output", "U1", "2.5", "90"}, {b.Name, b.Text, b.Synoptic, b.Action.ToString, b.OutputID, b.OutputValue.ToString(Globalization.CultureInfo.InvariantCulture), b.Width.ToString})
        Assert.Equal({"W1", "P2", "WebCam2", "70"}, {w.Name, w.VariableID, w.WebCam.ToString, w.Height.ToString})

        ' The clone must be deep: changing a label's text and removing an item in the copy leaves
        ' the original's text and its count of three untouched.
        Dim copia As cSinottico = s.Clone()
        CType(copia.Controls(0), cLabelProperties).Text = "Cambiato"
        copia.Controls.RemoveAt(2)
        Assert.Equal("Temperatura", CType(s.Controls(0), cLabelProperties).Text)
        Assert.Equal(3, s.Controls.Count)
    End Sub

    <Fact> _
    Public Sub MenuDellaLabelSollevaUnEventoPerVoce()
        Dim l As New cLabelProp With {.VariableID = "P1"}
        Dim ricevuti As New List(Of String)
        AddHandler l.ApriRealTime, Sub(id) ricevuti.Add("RT " & id)
        AddHandler l.ApriStorico, Sub(id) ricevuti.Add("SD " & id)
        AddHandler l.ApriAllarmi, Sub(id) ricevuti.Add("CA " & id)
        AddHandler l.ApriImmagine, Sub(id) ricevuti.Add("IM " & id)
        AddHandler l.ApriProcedura, Sub(id) ricevuti.Add("PR " & id)
        AddHandler l.ApriVarie, Sub(id) ricevuti.Add("VA " & id)
        AddHandler l.ApriWebCam1, Sub(id) ricevuti.Add("W1 " & id)
        AddHandler l.ApriWebCam2, Sub(id) ricevuti.Add("W2 " & id)
        AddHandler l.ApriDispositivo, Sub(id) ricevuti.Add("DI " & id)
        ' The arguments come in the order RT, SD, IM, PR, VA, CA, DI, but the menu puts CA third;
        ' the webcam items get the fixed texts "WebCam 1" and "WebCam 2" even though the last
        ' argument is Nothing.
        l.ImpostaMenu("RT", "SD", "IM", "PR", "VA", "CA", "DI", Nothing)
        Dim voci As List(Of ToolStripMenuItem) = l.Control.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem).ToList

        Assert.Equal({"RT", "SD", "CA", "IM", "PR", "VA", "WebCam 1", "WebCam 2", "DI"}, voci.Select(Function(v) v.Text))
        Assert.All({"IM", "PR", "WebCam 1", "WebCam 2", "DI"}, Sub(t) Assert.NotNull(voci.First(Function(v) v.Text = t).Image))
        ' Each item raises exactly one event, in menu order, carrying the label's VariableID.
        voci.ForEach(Sub(v) v.PerformClick())
        Assert.Equal({"RT P1", "SD P1", "CA P1", "IM P1", "PR P1", "VA P1", "W1 P1", "W2 P1", "DI P1"}, ricevuti)
    End Sub

    <Fact> _
    Public Sub PulsanteEWebCamInoltranoIloroEventi()
        Dim pulsante As New cButtonProp
        Dim mittente As Object = Nothing
        AddHandler pulsante.ButtonClick, Sub(sender, e) mittente = sender
        ' Click is raised on the inner control, and ButtonClick must report the wrapper, not that
        ' control, as its sender.
        Ambiente.Evento(pulsante.Control, "Click", EventArgs.Empty)
        Assert.Same(pulsante, mittente)

        Dim webcam As New cWebCamProp With {.VariableID = "P2"}
        Dim shot As String = Nothing
        ' Any sender other than the wrapper stores "altro", so the assertion fails if the event is
        ' forwarded without replacing the sender.
        AddHandler webcam.ApriShot, Sub(sender, id) shot = If(sender Is webcam, id, "altro")
        webcam.ImpostaMenu()
        webcam.Control.ContextMenuStrip.Items(0).PerformClick()
        Assert.Equal("P2", shot)

        Dim cam As New WebCam.cWebCam
        ' Once WebCamClass is set, the wrapper re-raises the camera's download events with itself
        ' as sender.
        webcam.WebCamClass = cam
        Dim scaricati As Byte() = Nothing, errore As Exception = Nothing
        AddHandler webcam.EvDownloadComplete, Sub(sender As Object, ByRef ms As MemoryStream) scaricati = If(sender Is webcam, ms.ToArray, Nothing)
        AddHandler webcam.EvDownloadError, Sub(sender As Object, ByRef ex As Exception) errore = If(sender Is webcam, ex, Nothing)
        Dim file As String = Path.GetTempFileName()
        System.IO.File.WriteAllBytes(file, {1, 2, 3})
        ' A three-byte temp file is downloaded through a file URI; success must fill scaricati and
        ' leave errore Nothing, while the missing ".manca" path must raise the error event.
        cam.Scarica(New Uri(file).AbsoluteUri)
        Assert.Equal({1, 2, 3}, scaricati.Select(Function(x) CInt(x)))
        Assert.Null(errore)
        cam.Scarica(New Uri(file & ".manca").AbsoluteUri)
        Assert.NotNull(errore)
    End Sub
End Class
