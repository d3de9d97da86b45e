Imports System.Drawing.Printing
Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports Statistiche_per_fatturazione
Imports Xunit

' Starts the SQL Server stand-in with the sample data (stubs/seed.sql), points the program's
' server setting at it, and starts the program as its Main does, on a thread of its own: the
' window is the default instance of that thread, and the tests act on it through Invoke.
Public Class StandInFixture
    Implements IDisposable

    Private ReadOnly StandIn As Process
    Public Finestra As frmStatistiche

    Public Sub New()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServerStandIn.exe")
        StandIn = Process.Start(New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        StandIn.StandardOutput.ReadLine()
        Statistiche_per_fatturazione.My.MySettings.Default("Server") = "Data Source=127.0.0.1,1433;User ID=sa"
        Dim pronta As New ManualResetEvent(False)
        Dim programma As New Thread(
            Sub()
                Dim applicazione As Statistiche_per_fatturazione.My.MyApplication = Statistiche_per_fatturazione.My.MyProject.Application
                AddHandler applicazione.Startup,
                    Sub()
                        Finestra = Statistiche_per_fatturazione.My.MyProject.Forms.frmStatistiche
                        AddHandler Finestra.Shown, Sub() pronta.Set()
                    End Sub
                applicazione.Run(New String() {})
            End Sub)
        programma.IsBackground = True
        programma.Start()
        pronta.WaitOne(60000)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StandIn.Kill()
    End Sub
End Class

Public Class FinestraTests
    Implements IClassFixture(Of StandInFixture)

    Private ReadOnly Finestra As frmStatistiche

    Public Sub New(ByVal fixture As StandInFixture)
        Finestra = fixture.Finestra
    End Sub

    Private Function Estrai(ByVal piattaforma As String, ByVal anno As String, ByVal entrate As Boolean) As String
        Return CStr(Finestra.Invoke(New Func(Of String)(
            Function()
                Finestra.cmbPiatta.SelectedItem = piattaforma
                Finestra.cmbAnno.SelectedItem = anno
                Finestra.chkEntrate.Checked = entrate
                Finestra.btnEstrai.PerformClick()
                Return Finestra.txtStat.Text
            End Function)))
    End Function

    Private Shared Function Atteso(ByVal piattaforma As String, ByVal anno As String, ByVal ParamArray mesi() As String) As String
        Return piattaforma & "  ANNO: " & anno & vbCrLf & vbCrLf & "MESE    APP         CAR  " & vbCrLf & vbCrLf &
            String.Concat(mesi.Select(Function(m) m & vbCrLf))
    End Function

    <Fact>
    Public Sub CaricaPiattaformeEAnni()
        Finestra.Invoke(New Action(
            Sub()
                Assert.Equal({"ALFA", "BETA"}, Finestra.cmbPiatta.Items.Cast(Of String)())
                Assert.Equal({"2008", "2009", "2010", "2011", "2012"}, Finestra.cmbAnno.Items.Cast(Of String)())
            End Sub))
    End Sub

    <Fact>
    Public Sub EstraiPerOgniSchemaDiCatalogo()
        Assert.Equal(Atteso("ALFA", "2008", "GEN       1       2", "MAR       2       1"), Estrai("ALFA", "2008", False))
        Assert.Equal(Atteso("BETA", "2010", "GIU       2       0", "LUG       1       3"), Estrai("BETA", "2010", False))
        Assert.Equal(Atteso("ALFA", "2011", "MAR       3       2"), Estrai("ALFA", "2011", False))
    End Sub

    <Fact>
    Public Sub EstraiEntrate()
        Assert.Equal(Atteso("ALFA", "2008", "GEN       1       2", "FEB       2       1"), Estrai("ALFA", "2008", True))
    End Sub

    <Fact>
    Public Sub EstraiSenzaPiattaformaAvvisaELasciaVuoto()
        Finestra.Invoke(New Action(Sub() Finestra.cmbPiatta.SelectedIndex = -1))
        Premi(Finestra.btnEstrai, DialogResult.OK)
        Assert.Equal("", CStr(Finestra.Invoke(New Func(Of String)(Function() Finestra.txtStat.Text))))
    End Sub

    <Fact>
    Public Sub StampaOgniParteUnaVolta()
        Dim anteprima As New PreviewPrintController
        PrnModulo.StampaTesto.PrintController = anteprima
        Finestra.Invoke(New Action(Sub() Finestra.txtStat.Text = String.Join(vbCrLf, Enumerable.Range(1, 120))))
        Premi(Finestra.btnStampa, DialogResult.Cancel)
        Assert.Empty(anteprima.GetPreviewPageInfo())
        Premi(Finestra.btnStampa, DialogResult.OK)
        Assert.Equal(3, anteprima.GetPreviewPageInfo().Length)
    End Sub

    ' Presses the button on the window's thread and answers the modal dialog that it opens.
    Private Sub Premi(ByVal pulsante As Button, ByVal risposta As DialogResult)
        Dim risponde As Task = Task.Run(
            Sub()
                Dim dialogo As Form = Nothing
                SpinWait.SpinUntil(Function()
                                       dialogo = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot Finestra)
                                       Return dialogo IsNot Nothing
                                   End Function, 10000)
                dialogo.Invoke(New Action(Sub() CType(If(risposta = DialogResult.OK, dialogo.AcceptButton, dialogo.CancelButton), Button).PerformClick()))
            End Sub)
        Finestra.Invoke(New Action(AddressOf pulsante.PerformClick))
        risponde.Wait()
    End Sub

End Class
