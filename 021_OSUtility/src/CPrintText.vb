' Prints a block of text as pages, each with a bold title header, a body in Courier New and a
' footer. The public Print overloads set the margins and show the print dialog. On OK, Print
' splits the text into lines and resets the per-job fields. PrintDocument then raises PrintPage
' once per page, and PrintPageHandler calls PrintHeader, PrintBody and PrintFooter in that order,
' passing the vertical position fY along by reference. The fields carry state from page to page:
' mnLine is where the next page's body resumes and mnPageNumber counts pages, so both must be
' reset before each job, which Print does.
Option Strict On
Option Explicit On
Option Infer Off

Imports EldeLin
Imports System.Runtime.InteropServices

''' <summary>
''' Class used to print text ie for use in printing database layout
''' </summary>
Public Class CPrintText

#Region "Constants"
    Private Const FONTNAME As String = "Courier New"
    Private Const FONTSIZE As Single = 9.0!
#End Region


#Region "Local Variables"
    ''' <summary>
    ''' Empty means not set; the ProductName getter then fills it from the application's product
    ''' name on first read.
    ''' </summary>
    Protected msProductName As String = String.Empty
    Protected msTitleLeft As String
    Protected msTitleRight As String
    ''' <summary>
    ''' Captured once per job, so every page's footer shows the same date and time.
    ''' </summary>
    Protected mdDate As Date
    ''' <summary>
    ''' Lines of the text being printed, split on CR LF by Print and read by PrintBody.
    ''' </summary>
    Protected masLines() As String
    ''' <summary>
    ''' Index into masLines of the next line to print; it persists between PrintPage events, so each
    ''' page resumes where the previous one stopped.
    ''' </summary>
    Protected mnLine As Integer
    ''' <summary>
    ''' Number shown in the next footer; it starts at 1 for each job, and PrintFooter raises it
    ''' after drawing.
    ''' </summary>
    Protected mnPageNumber As Integer
#End Region


#Region "Public Methods"
    ''' <summary>
    ''' Performs the printing.
    ''' </summary>
    ''' <param name="sTitleLeft">Left Hand Title</param>
    ''' <param name="sTitleRight">Right Hand Title</param>
    ''' <param name="sText">Text to Print</param>
    Public Sub Print(ByVal sTitleLeft As String, ByVal sTitleRight As String, ByVal sText As String)
        Dim sNativeMessage As String = String.Empty

        ' The Catch below runs only when FilterNativeException returns True for the exception;
        ' otherwise the exception propagates to the caller. Every method in this file uses the
        ' same pattern.
        Try
            Dim pSettings As New System.Drawing.Printing.PageSettings

            ' PageSettings margins are in hundredths of an inch, so 75 gives three quarters of an
            ' inch on each side.
            pSettings.Margins.Left = 75
            pSettings.Margins.Right = 75
            pSettings.Margins.Top = 75
            pSettings.Margins.Bottom = 75

            Print(sTitleLeft, sTitleRight, sText, pSettings)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' Performs the printing.
    ''' </summary>
    ''' <param name="sTitleLeft">Left Hand Title</param>
    ''' <param name="sTitleRight">Right Hand Title</param>
    ''' <param name="sText">Text to Print</param>
    ''' <param name="oPageSettings">Print settings containing margin settings</param>
    Public Sub Print(ByVal sTitleLeft As String, sTitleRight As String, ByVal sText As String, ByVal oPageSettings As Drawing.Printing.PageSettings)
        Dim sNativeMessage As String = String.Empty

        Try
            Dim oPrintDialog As New System.Windows.Forms.PrintDialog
            Dim oPrintDocument As New System.Drawing.Printing.PrintDocument
            Try

                ' Both titles must be non-Nothing, since Trim is called on each; the header draws
                ' the trimmed copies, while DocumentName below gets the untrimmed left title.
                msTitleLeft = sTitleLeft.Trim
                msTitleRight = sTitleRight.Trim

                oPrintDocument.DocumentName = sTitleLeft
                oPrintDocument.DefaultPageSettings = oPageSettings

                oPrintDialog.Document = oPrintDocument

                ' Nothing is printed and no per-job field is reset unless the user confirms the
                ' dialog.
                If oPrintDialog.ShowDialog = Windows.Forms.DialogResult.OK Then

                    ' Only CR LF ends a line; a bare line feed stays inside one element. An empty
                    ' text gives one empty line, so one page with header and footer is still
                    ' printed.
                    masLines = Split(sText, vbCrLf)
                    mnPageNumber = 1
                    mnLine = 0
                    mdDate = Now
                    ' The handler is attached only for this call and removed in Finally, so it is
                    ' detached even when Print throws.
                    AddHandler oPrintDocument.PrintPage, AddressOf PrintPageHandler
                    Try
                        ' Print keeps raising PrintPage for as long as the handler sets
                        ' HasMorePages to True.
                        oPrintDocument.Print()
                    Finally
                        RemoveHandler oPrintDocument.PrintPage, AddressOf PrintPageHandler
                    End Try
                End If

            Finally
                oPrintDialog.Dispose()
                oPrintDocument.Dispose()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
        End Try
    End Sub


    Private Sub PrintPageHandler(sender As Object, e As Drawing.Printing.PrintPageEventArgs)
        Dim sNativeMessage As String = String.Empty

        Try
            Dim fY As Single
            Dim fX As Single

            ' Each page starts at the top-left corner of the margin area; header and body each
            ' move fY down for the part that follows.
            fX = e.MarginBounds.Left
            fY = e.MarginBounds.Top
            PrintHeader(fX, fY, e)
            PrintBody(fX, fY, e)
            ' PrintFooter places itself from the bottom margin, so the fY it receives is not used
            ' for placement.
            PrintFooter(fX, fY, e)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, True)
        End Try
    End Sub
#End Region


#Region "Public Properties"
    Public Property ProductName() As String
        Get
            Dim sNativeMessage As String = String.Empty

            Try
                ' Setting the property to an empty string makes the next read fall back to the
                ' application's product name again and store it.
                If msProductName.Length = 0 Then
                    msProductName = Windows.Forms.Application.ProductName
                End If
                ProductName = msProductName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
            End Try
        End Get
        Set(value As String)
            msProductName = value
        End Set
    End Property
#End Region


#Region "Protected Overrideables"
    Protected Overridable Sub PrintHeader(ByVal fX As Single, ByRef fY As Single, ByVal e As Drawing.Printing.PrintPageEventArgs)
        Dim sNativeMessage As String = String.Empty

        Try
            Dim pGR As Drawing.Graphics = e.Graphics
            Dim pFont As New Drawing.Font(familyName:=FONTNAME, emSize:=9.0!, style:=System.Drawing.FontStyle.Bold)
            Dim fXR As Single


            pGR.DrawString(msTitleLeft, pFont, Drawing.Brushes.Black, fX, fY)
            If msTitleRight.Length > 0 Then
                ' Right-aligns the right title: with MarginBounds.Right at 775 and a measured
                ' width of 120, it starts at x = 655.
                fXR = e.MarginBounds.Right - pGR.MeasureString(msTitleRight, pFont).Width
                pGR.DrawString(msTitleRight, pFont, Drawing.Brushes.Black, fXR, fY)
            End If
            ' The step uses the left title's height; the second identical step after the rule
            ' leaves one blank line of that height between the rule and the body.
            fY += pGR.MeasureString(msTitleLeft, pFont).Height

            pGR.DrawLine(System.Drawing.Pens.Black, e.MarginBounds.Left, fY, e.MarginBounds.Right, fY)
            fY += pGR.MeasureString(msTitleLeft, pFont).Height
            pFont.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, True)
        End Try
    End Sub


    Protected Overridable Sub PrintBody(ByVal fX As Single, ByRef fY As Single, ByVal e As Drawing.Printing.PrintPageEventArgs)
        Dim sNativeMessage As String = String.Empty

        Try
            Dim pGR As Drawing.Graphics = e.Graphics
            Dim pFont As New Drawing.Font(familyName:=FONTNAME, emSize:=9.0!)
            Dim sSpacer As Drawing.SizeF
            Dim sString As Drawing.SizeF
            Dim sDummy As Drawing.SizeF
            Dim rect As Drawing.RectangleF
            Dim fTop As Single = fY

            ' Measuring within the margin width lets a long line wrap, so sString.Height covers
            ' all of its wrapped lines.
            sSpacer = New Drawing.SizeF(width:=e.MarginBounds.Width, height:=e.MarginBounds.Height)
            rect = New Drawing.RectangleF
            ' One line's height in the body font; two of these above the bottom margin are kept
            ' free for the footer.
            sDummy = pGR.MeasureString(text:="Dummy_pPqQW", font:=pFont)

            ' The condition uses the height of the line measured on the previous pass, which is
            ' zero on entry, so at first only fY itself is checked against the limit.
            While (mnLine < masLines.Length AndAlso
                (fY + sString.Height < e.MarginBounds.Bottom - sDummy.Height * 2)
            )
                sString = pGR.MeasureString(text:=masLines(mnLine), font:=pFont, layoutArea:=sSpacer)
                ' A line that does not fit, unless it starts the page, is not drawn and mnLine does
                ' not move, so it becomes the first line of the next page. fY still advances, which
                ' ends the loop.
                If fY + sString.Height <= e.MarginBounds.Bottom - sDummy.Height * 2 OrElse fY = fTop Then
                    rect.X = fX
                    rect.Y = fY
                    rect.Width = e.MarginBounds.Width
                    ' The rectangle ends at the footer reserve, so only the part of a wrapped line
                    ' that fits there is drawn.
                    rect.Height = e.MarginBounds.Bottom - sDummy.Height * 2 - fY
                    pGR.DrawString(masLines(mnLine), pFont, Drawing.Brushes.Black, layoutRectangle:=rect)
                    mnLine += 1
                End If
                ' An empty line measures zero height; advancing by one dummy line keeps blank
                ' lines visible as spacing.
                If sString.Height > 0 Then
                    fY += sString.Height
                Else
                    fY += sDummy.Height
                End If
            End While

            ' True while lines remain, which makes PrintDocument raise another PrintPage; mnLine
            ' is left at the first line not yet drawn.
            e.HasMorePages = mnLine < masLines.Length

            pFont.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, True)
        End Try
    End Sub


    Protected Overridable Sub PrintFooter(ByVal fX As Single, ByRef fY As Single, ByVal e As Drawing.Printing.PrintPageEventArgs)
        Dim sNativeMessage As String = String.Empty

        Try
            Dim pGR As Drawing.Graphics = e.Graphics
            Dim pFont As New Drawing.Font(familyName:=FONTNAME, emSize:=9.0!, style:=Drawing.FontStyle.Bold)
            Dim fXR As Single
            Dim sDate As String
            Dim size As Drawing.SizeF
            Dim fHeight As Single

            size = pGR.MeasureString(text:="Page " & mnPageNumber, font:=pFont)
            fHeight = size.Height
            ' The rule sits a tenth of a line above the footer text, which is placed so that its
            ' bottom meets the bottom margin.
            fY = e.MarginBounds.Bottom - fHeight * 1.1!

            pGR.DrawLine(System.Drawing.Pens.Black, e.MarginBounds.Left, fY, e.MarginBounds.Right, fY)
            fY = e.MarginBounds.Bottom - fHeight

            ' Draw the text
            pGR.DrawString(s:="Page " & mnPageNumber, font:=pFont, brush:=Drawing.Brushes.Black, x:=fX, y:=fY)
            fXR = e.MarginBounds.Left + e.MarginBounds.Width
            size = pGR.MeasureString(ProductName, pFont)
            ' Centres the product name: with Left 75, Width 700 and a name 100 wide, x = 75 + (700
            ' - 100) / 2 = 375.
            fXR = e.MarginBounds.Left + (e.MarginBounds.Width - size.Width) / 2
            pGR.DrawString(ProductName, pFont, Drawing.Brushes.Black, fXR, fY)
            ' ToString without a format uses the current culture's general date and time pattern.
            sDate = mdDate.ToString()
            size = pGR.MeasureString(sDate, pFont)
            fXR = e.MarginBounds.Right - size.Width
            pGR.DrawString(sDate, pFont, Drawing.Brushes.Black, fXR, fY)
            ' Raised after drawing, so the next PrintPage shows the following number.
            mnPageNumber += 1
            pFont.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, True)
        End Try
    End Sub
#End Region

End Class
