' Builds a plain-text monthly report for one platform and year into the shared SbTxtStat buffer.
' EstraiDati reads the module-level Anno and the platform combo on frmStatistiche to choose a
' database and table names. It then runs one grouped query and appends one line per month, using
' ConvertMese for the month label. The returned string is always empty. Callers must set Anno and
' clear SbTxtStat before calling, then read SbTxtStat afterwards.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Windows.Forms
Module Procedure
    Public Anno As String
    Public Piattaforma As String
    ''' <summary>
    ''' EstraiDati only ever appends to this buffer, so the caller is responsible for emptying it
    ''' between reports.
    ''' </summary>
    Public SbTxtStat As New StringBuilder


    ''' <summary>
    ''' The year is taken from Anno, not from AnnoDati. Entrata "NO" counts records whose latest
    ''' track row has stato '04'; any other value uses stato '01'.
    ''' </summary>
    Function EstraiDati(ByVal AnnoDati As String, ByVal Entrata As String) As String

        Dim Database As String
        Dim tabgestione As String
        Dim tabtrack As String

        ' For 2008 and 2009, one year database holds per-platform tables prefixed with the
        ' platform name, such as X_gestione. In 2010 the tables have plain names. From 2011
        ' onward, the platform itself is the database.
        If Anno = "2008" Then
            Database = "web2008"
            tabgestione = frmStatistiche.cmbPiatta.SelectedItem & "_gestione"
            tabtrack = frmStatistiche.cmbPiatta.SelectedItem & "_track"
        End If

        If Anno = "2009" Then
            Database = "web2009"
            tabgestione = frmStatistiche.cmbPiatta.SelectedItem & "_gestione"
            tabtrack = frmStatistiche.cmbPiatta.SelectedItem & "_track"
        End If

        If Anno = "2010" Then
            Database = "web2010"
            tabgestione = "gestione"
            tabtrack = "track"
        End If

        If Anno = "2011" Then
            Database = frmStatistiche.cmbPiatta.SelectedItem
            tabgestione = "gestione"
            tabtrack = "track"
        End If

        If Anno = "2012" Then
            Database = frmStatistiche.cmbPiatta.SelectedItem
            tabgestione = "gestione"
            tabtrack = "track"
        End If

        Dim mesi As String = String.Empty
        Dim ConnessDati As String
        Dim ComandoSql As String

        If Entrata = "NO" Then
            ' The subquery keeps each pratica's latest track date, data1. The first two characters
            ' of data1 hold the year and characters 3–4 hold the month; SQL SUBSTRING is 1-based.
            ComandoSql = "SELECT SUBSTRING (t.data1,3,2) AS data, COUNT(g.pratica) AS numpratiche, SUM(CAST(g.cat10 AS int)+g.cat20+g.cat30+g.cat40+g.cat50+g.cat60) AS app,"
            ComandoSql = ComandoSql & "SUM(CAST(g.cat70 AS int)+g.cat80) AS car FROM "
            ComandoSql = ComandoSql & NomeTabella(tabgestione) & " AS g,"
            ComandoSql = ComandoSql & "( SELECT pratica AS pratica, MAX(data) AS data1 FROM "
            ComandoSql = ComandoSql & NomeTabella(tabtrack) & " WHERE stato='04'  GROUP BY pratica) AS t WHERE "
            ComandoSql = ComandoSql & "g.pratica=t.pratica AND (g.tipo = 'i' OR g.tipo = 'e' OR g.tipo = 'n' OR g.tipo  = 'f') "
            ComandoSql = ComandoSql & "AND left(t.data1,2)=@anno "
            ComandoSql = ComandoSql & "GROUP BY SUBSTRING (t.data1,3,2) ORDER BY SUBSTRING (t.data1,3,2)"
        Else
            ComandoSql = "SELECT SUBSTRING (t.data1,3,2) AS data, COUNT(g.pratica) AS numpratiche, SUM(CAST(g.cat10 AS int)+g.cat20+g.cat30+g.cat40+g.cat50+g.cat60) AS app,"
            ComandoSql = ComandoSql & "SUM(CAST(g.cat70 AS int)+g.cat80) AS car FROM "
            ComandoSql = ComandoSql & NomeTabella(tabgestione) & " AS g,"
            ComandoSql = ComandoSql & "( SELECT pratica AS pratica, MAX(data) AS data1 FROM "
            ComandoSql = ComandoSql & NomeTabella(tabtrack) & " WHERE stato='01'  GROUP BY pratica) AS t WHERE "
            ComandoSql = ComandoSql & "g.pratica=t.pratica AND (g.tipo = 'i' OR g.tipo = 'e' OR g.tipo = 'n' OR g.tipo  = 'f') "
            ComandoSql = ComandoSql & "AND left(t.data1,2)=@anno "
            ComandoSql = ComandoSql & "GROUP BY SUBSTRING (t.data1,3,2) ORDER BY SUBSTRING (t.data1,3,2)"
        End If

        ' The server part comes from settings, and only the catalog varies with the year.
        ConnessDati = My.Settings.Server & ";Initial Catalog=" & Database

        ' If either combo is empty, the query never runs and nothing is appended, so the caller
        ' shows an empty report.
        If frmStatistiche.cmbPiatta.Text <> "" And frmStatistiche.cmbAnno.Text <> "" Then

            Using Cn As New SqlConnection(ConnessDati)

                ' Crea il comando e lo associa alla connessione
                Dim Comando As New SqlCommand(ComandoSql, Cn)
                ' The parameter holds the last two digits of the year, matching LEFT(data1,2). For
                ' example, "2011" becomes "11", so a data1 starting "1103" is counted under month
                ' "03", which appears as MAR.
                Comando.Parameters.Add("@anno", SqlDbType.NVarChar, 2).Value = Microsoft.VisualBasic.Right(Anno, 2)

                ' Apre la connessione
                Cn.Open()


                ' Recupera un DataReader
                Dim Reader As SqlDataReader = Comando.ExecuteReader()

                ' vbCr & vbLf is a Windows line break. The title and column header each end with a
                ' blank line.
                SbTxtStat.Append(frmStatistiche.cmbPiatta.Text & "  ANNO: " & frmStatistiche.cmbAnno.Text & vbCr & vbLf & vbCr & vbLf)
                SbTxtStat.Append("MESE    APP         CAR  " & vbCr & vbLf & vbCr & vbLf)
                ' Legge tutte le righe disponibili
                Do While Reader.Read()
                    ' Columns 0, 2 and 3 are the month, app and car. The numpratiche count in
                    ' column 1 is not written.
                    SbTxtStat.Append(ConvertMese(Reader(0).ToString) & "       " & Reader(2).ToString & "       " & Reader(3).ToString & vbCr & vbLf)

                Loop

            End Using
        Else

            MsgBox("SELZIONARE PIATTAFORMA E ANNO")

        End If

        Return mesi

    End Function

    ''' <summary>
    ''' Quotes a name as a T-SQL bracketed identifier, doubling any ']'. For example, "a]b" becomes
    ''' "[a]]b]".
    ''' </summary>
    Private Function NomeTabella(ByVal Nome As String) As String
        Return "[" & Replace(Nome, "]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Maps "01" through "12" to Italian three-letter month names. Any other input, such as "1"
    ''' without a leading zero, returns an empty string.
    ''' </summary>
    Function ConvertMese(ByVal Mese As String) As String

        Dim NomeMese As String = String.Empty


        If Mese = "01" Then
            NomeMese = "GEN"
        End If
        If Mese = "02" Then
            NomeMese = "FEB"
        End If
        If Mese = "03" Then
            NomeMese = "MAR"
        End If
        If Mese = "04" Then
            NomeMese = "APR"
        End If
        If Mese = "05" Then
            NomeMese = "MAG"
        End If
        If Mese = "06" Then
            NomeMese = "GIU"
        End If
        If Mese = "07" Then
            NomeMese = "LUG"
        End If
        If Mese = "08" Then
            NomeMese = "AGO"
        End If
        If Mese = "09" Then
            NomeMese = "SET"
        End If
        If Mese = "10" Then
            NomeMese = "OTT"
        End If
        If Mese = "11" Then
            NomeMese = "NOV"
        End If
        If Mese = "12" Then
            NomeMese = "DIC"
        End If
        Return NomeMese
    End Function

End Module
