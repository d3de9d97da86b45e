' Prints a block of text across as many pages as it needs. The caller sets StringToPrint and calls
' Print on StampaTesto. StampaDoc then runs once per page and trims StringToPrint down to whatever
' remains unprinted.
Imports System.Drawing.Printing

Module PrnModulo

    Public StringToPrint As String
    Public printerSet As New System.Drawing.Printing.PageSettings
    Public WithEvents StampaTesto As New System.Drawing.Printing.PrintDocument

    Sub StampaDoc(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles StampaTesto.PrintPage

        Dim chars As Integer
        Dim lines As Integer
        Dim sf As New StringFormat
        Dim fnt As New Font("Arial", 14)
        Dim rectF As New RectangleF(e.MarginBounds.Left, e.MarginBounds.Top, _
            e.MarginBounds.Width, e.MarginBounds.Height)
        ' The layout area is one line shorter than the margins, so that MeasureString reports a
        ' character count that fits comfortably on the page.
        Dim sizeF As New SizeF(e.MarginBounds.Width, e.MarginBounds.Height - _
            fnt.GetHeight(e.Graphics))
        sf.Trimming = System.Drawing.StringTrimming.Word
        ' With word trimming, chars stops at a word boundary. For example, if 1800 of 5000
        ' characters fit, page one draws those 1800 characters.
        e.Graphics.MeasureString(StringToPrint, fnt, sizeF, sf, chars, lines)
        Dim toPrint As String = StringToPrint.Substring(0, chars)
        e.Graphics.DrawString(toPrint, fnt, System.Drawing.Brushes.Black, rectF, sf)
        fnt.Dispose()
        sf.Dispose()

        ' Continuing the example, the remaining 3200 characters become StringToPrint and the page
        ' event fires again. StringToPrint must not be Nothing when printing starts, or the
        ' Substring calls throw.
        If (chars < StringToPrint.Length) Then
            StringToPrint = StringToPrint.Substring(chars)
            e.HasMorePages = True
        Else
            e.HasMorePages = False
        End If
    End Sub
End Module
