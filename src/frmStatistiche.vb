' Statistics form. On load it fills the platform list from the web database and the year list with
' fixed values. The extract buttons clear the shared report buffer, set Procedure.Anno, call
' EstraiDati and display the buffer. The print button hands the displayed text to PrnModulo.
Imports System.Data.SqlClient

Public Class frmStatistiche

    Private Sub frmStatistiche_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim connectionString As String = My.Settings.Server & ";Initial Catalog=web"
        Dim sql As String = "SELECT DISTINCT db FROM utenti ORDER BY db"
        Dim connection As New SqlConnection(connectionString)
        Dim command As New SqlCommand(sql, connection)

        Dim da As SqlDataReader
        Try
            connection.Open()
            da = command.ExecuteReader
            While da.Read
                ' Platform names are stored uppercased and later used directly as table prefixes
                ' or database names.
                cmbPiatta.Items.Add(StrConv(da(0).ToString, VbStrConv.Uppercase))
            End While
        Catch ex As SqlException
            Console.WriteLine(ex.ToString())
            MsgBox(ex.Message)

        Finally
            connection.Close()
            connection = Nothing
        End Try
        cmbAnno.Items.Add("2008")
        cmbAnno.Items.Add("2009")
        cmbAnno.Items.Add("2010")
        cmbAnno.Items.Add("2011")
        cmbAnno.Items.Add("2012")
    End Sub

    Private Sub btnEstrai_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEstrai.Click
        txtStat.Text = String.Empty
        ' EstraiDati reads Anno rather than its argument, so Anno must be set before the call.
        Anno = CStr(cmbAnno.SelectedItem)
        SbTxtStat.Remove(0, SbTxtStat.Length)
        txtStat.Text = "ATTENDERE..."
        ' Lets the "ATTENDERE..." text paint before the query blocks the UI thread.
        Application.DoEvents()
        If chkEntrate.Checked = False Then
            EstraiDati(cmbAnno.Text, "NO")
        Else
            EstraiDati(cmbAnno.Text, "SI")
        End If
        txtStat.Text = SbTxtStat.ToString
    End Sub


    Private Sub btnStampa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStampa.Click

        Dim StringaTitolo As String

        Dim StampaDialog As New PrintDialog

        Dim risultato As DialogResult

        risultato = StampaDialog.ShowDialog

        StringaTitolo = "PIATTAFORMA: " & cmbPiatta.SelectedItem & "  ANNO: " & cmbAnno.SelectedItem & vbCrLf & vbCrLf

        ' StringToPrint is set even when the dialog is cancelled. Because the displayed text
        ' already contains a platform/year line, the printout repeats it under this title.
        PrnModulo.StringToPrint = StringaTitolo & txtStat.Text

        If risultato = DialogResult.OK Then

            PrnModulo.StampaTesto.PrinterSettings = StampaDialog.PrinterSettings

            PrnModulo.StampaTesto.DocumentName = "Statistiche Fatturazione"

            PrnModulo.StampaTesto.Print()

        End If

    End Sub

    ''' <summary>
    ''' Same flow as btnEstrai_Click, except that it always passes "SI", so it counts stato '01'.
    ''' </summary>
    Private Sub btnHubPrato_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtStat.Text = String.Empty
        Procedure.Anno = CStr(cmbAnno.SelectedItem)
        SbTxtStat.Remove(0, SbTxtStat.Length)
        txtStat.Text = "ATTENDERE..."
        Application.DoEvents()
        EstraiDati(cmbAnno.Text, "SI")
        txtStat.Text = SbTxtStat.ToString
    End Sub


End Class
