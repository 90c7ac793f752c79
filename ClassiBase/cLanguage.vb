Imports System.IO

''' <summary>
''' A language file: "[Section]" lines, then "Key=Text" lines, in UTF-8.
''' </summary>
Public Class cLanguage
    Private mSezioni As New Dictionary(Of String, Dictionary(Of String, String))
    Private mSezione As Dictionary(Of String, String)

    Public Sub New(ByVal iFile As String)
        Dim sez As Dictionary(Of String, String) = Nothing
        For Each riga As String In File.ReadAllLines(iFile, Text.Encoding.UTF8)
            riga = riga.Trim
            If riga.StartsWith("[") AndAlso riga.EndsWith("]") Then
                sez = New Dictionary(Of String, String)
                mSezioni(riga.Substring(1, riga.Length - 2)) = sez
            ElseIf sez IsNot Nothing AndAlso riga.Contains("=") Then
                Dim i As Integer = riga.IndexOf("=")
                sez(riga.Substring(0, i).Trim) = riga.Substring(i + 1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Makes iNome the current section; False when the file has no such section.
    ''' </summary>
    Public Function SetSection(ByVal iNome As String) As Boolean
        Return mSezioni.TryGetValue(iNome, mSezione)
    End Function

    Public Function CercaVoce(ByVal iChiave As String, ByVal iDefault As String) As String
        Dim voce As String = Nothing
        If mSezione IsNot Nothing AndAlso mSezione.TryGetValue(iChiave, voce) Then Return voce
        Return iDefault
    End Function
End Class
