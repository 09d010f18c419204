' Draws one certificate page from a PrintPage event: a logo and an underlined title above the top
' margin, a ruled table that fills the margin box, a confirmation checkbox line, a signature block
' and an optional user logo. Every value is read from a control on m_frmCertificate, every caption
' comes from a g_ClsAppMessage.GetMessage key, and DrawStringResize places each text inside a cell
' of a given width. Three form settings steer the layout: rdoBZR adds an alarm-gas block and two
' closing rows and shrinks the vertical scale, rdoLeft switches values between left-aligned and
' centred, and one model text narrows the gas grid to four columns. Rows are placed by a running
' index i times a fixed row height, measured from MarginBounds.Top. Each section must therefore
' advance i exactly once per row it draws, or every later rule and the outer frame shift out of
' line.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports System.IO

Partial Public Class LogHeader
    Inherits System.Windows.Forms.UserControl

#Region "Certificate Print"
    ''' <summary>
    ''' Lays out a single page and never sets e.HasMorePages, so the print job ends after this page.
    ''' Horizontal sizes are reference constants times ZoomXPercent. Table fonts and row height use
    ''' ZoomYPercent, and the title and signature spacing use ZoomsubPercent. The whole page
    ''' therefore stretches to whatever MarginBounds the current page settings give.
    ''' </summary>
    Private Sub Certificate_Print(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        ' Despite its name this brush paints black. It is the only brush passed to any draw call
        ' here, so every caption, value and checkbox glyph on the page comes out black.
        Dim brushWhite As New SolidBrush(Color.Black)
        Dim strImagePath As String
        ' i is the current table row, counted in lineSpace steps from the top margin. J only
        ' drives the loops that draw the vertical rules between gas columns.
        Dim i, J As Integer
        ' lLeftLine is the table's left edge and lLeftParameter the boundary between the bold
        ' label column and the value area. lTitleLinePosition is reused as the current y position:
        ' first for the title, then for each rule and each text line.
        Dim lLeftLine As Single
        Dim lLeftParameter As Single
        Dim lTitleLinePosition As Single

        ' Number of gas columns in the per-gas grids: 4 when the model box holds exactly the
        ' literal tested below, 5 for any other text, including an empty box. It divides the width
        ' left after the merge and value columns, so it alone sets GaslevelColumnWidth.
        Dim ColumnCountForGX3R As Integer
        Dim CenterParameterWcolum As Single
        Dim ZoomXPercent As Single
        ' Seven font variables but only five Font objects are created; FontSign and FontSignData
        ' alias existing ones.
        Dim FontContent, FontData, FontHead, FontTitle, FontSub, FontSign, FontSignData As Font


        ' Scale from a 748-unit-wide reference layout to the real margin width. A Letter page with
        ' one-inch margins has MarginBounds 100, 100, 650 × 900 in hundredths of an inch. That
        ' gives ZoomXPercent ≈ 0.869, so the 230-unit label column becomes ≈ 199.9 units wide.
        ' These figures are used as the running example below.
        ZoomXPercent = e.MarginBounds.Width / 748
        ' Vertical counterpart against a 959.2-unit reference height; it sizes the table fonts and
        ' the row height. With a margin height of 900 it is ≈ 0.938.
        Dim ZoomYPercent As Single = e.MarginBounds.Height / 959.2

        ' All fonts below are built from m_strCertificateFontName. GetCertificateFont is called
        ' first only while that field is still Nothing, so once it holds a name, later pages skip
        ' the call.
        If m_strCertificateFontName Is Nothing Then
            GetCertificateFont()
        End If

        ' The rdoBZR layout draws 33 table rows instead of 27, so the vertical scale is multiplied
        ' by 27/33 to keep the table about the same height. In the example ZoomYPercent drops from
        ' ≈ 0.938 to ≈ 0.768 and lineSpace from 32 to 26. The table then ends 33 × 26 = 858 units
        ' tall against 27 × 32 = 864. This runs before any font is built, so every table font
        ' shrinks with it.
        If m_frmCertificate.rdoBZR.Checked = True Then
            ZoomYPercent = ZoomYPercent * 27.0! / 33.0!
            ' FontContent is used only for the two confirmation lines under the table. In rdoBZR
            ' mode it starts from 12 points to offset the smaller scale: 12 × 0.768 ≈ 9.2 points,
            ' against 11 × 0.938 ≈ 10.3 points otherwise.
            FontContent = New Font(m_strCertificateFontName, 12.0! * ZoomYPercent, FontStyle.Regular)
        Else
            FontContent = New Font(m_strCertificateFontName, 11.0! * ZoomYPercent, FontStyle.Regular)
        End If
        ' FontData carries values, sub-captions and the small grid cells; FontHead carries the
        ' bold label-column captions. Both are 11 points times the vertical scale, so rdoBZR mode
        ' prints them smaller.
        FontData = New Font(m_strCertificateFontName, 11.0! * ZoomYPercent, FontStyle.Regular)
        FontHead = New Font(m_strCertificateFontName, 11.0! * ZoomYPercent, FontStyle.Bold)

        ' A separate vertical scale against an 872-unit reference height. It is taken from the
        ' unadjusted margin height, so the title, the signature spacing and the user logo offset
        ' ignore the 27/33 reduction. In the example it is 900 / 872 ≈ 1.032.
        Dim ZoomsubPercent As Single = e.MarginBounds.Height / 872.0


        ' The title is 22 points times ZoomsubPercent, ≈ 22.7 points in the example. FontSub is
        ' the regular font used for the signature values.
        FontTitle = New Font(m_strCertificateFontName, 22.0! * ZoomsubPercent, FontStyle.Bold)
        FontSub = New Font(m_strCertificateFontName, 11.0! * ZoomsubPercent, FontStyle.Regular)
        ' Font is a reference type, so these two assignments share the same objects rather than
        ' making new fonts. Signature captions therefore always match FontSub, and the per-gas
        ' cells always match FontData.
        FontSign = FontSub
        FontSignData = FontData
        ' The 2-unit pen draws only the title underline, the outer frame and the full-height
        ' label-column separator. The 1-unit pen draws every inner row and column rule.
        Dim BlackPen As New Pen(Color.Black, 2)
        Dim penBlack As New Pen(Color.Black, 1)
        Dim penRed As New Pen(Color.Red, 1)

        ' With a point origin, Near puts the text's left edge at x, Center centres the text on x,
        ' and Far ends the text at x. Centred values are drawn by passing a cell's midpoint with
        ' the centre format, not a rectangle.
        Dim MeasureFormatLeft As New StringFormat
        MeasureFormatLeft.Alignment = (StringAlignment.Near)

        Dim MeasureFormatCenter As New StringFormat
        MeasureFormatCenter.Alignment = (StringAlignment.Center)

        ' Used only for the signature captions, so each caption ends exactly at the boundary of
        ' the signature value column.
        Dim MeasureFormatRigth As New StringFormat
        MeasureFormatRigth.Alignment = (StringAlignment.Far)

        ' colum count
        If m_frmCertificate.txtModel_val.Text = "GX-3R" Then
            ' An exact text comparison on the model box: only that literal selects four columns.
            ColumnCountForGX3R = 4
        Else
            ColumnCountForGX3R = 5
        End If


        Dim lineSpace As Integer
        ' Row height in page units. Assigning the Single product to an Integer rounds to the
        ' nearest whole number, with ties to even: 34 × 0.938 ≈ 31.9 → 32. Every rule at Top + i ×
        ' lineSpace therefore falls on whole units, and the frame height i × lineSpace ends on the
        ' same y as the last rule.
        lineSpace = 34.0! * ZoomYPercent
        ' The header logo is read from the bmp folder beside the executable. Image.FromFile raises
        ' an exception if that file is absent or not a readable image, which ends the handler
        ' before anything has been drawn.
        Dim myImage As Image = Image.FromFile(Application.StartupPath + "/bmp/TELRIDEX.png")
        Dim ImageWidth = myImage.Width
        Dim ImageHeight = myImage.Height
        ' The logo is always drawn 60 units tall with its aspect ratio kept: ZoomHeight works out
        ' to 60 and ZoomWidth to 60 × width / height. For example, a 300 × 100 image is drawn 180
        ' × 60.
        Dim ZoomImage As Single = 60 / ImageHeight
        Dim VImageRatio As Single = ImageWidth / ImageHeight
        Dim ZoomHeight As Single = ImageHeight * ZoomImage
        Dim ZoomWidth As Single = ZoomHeight * VImageRatio

        ' margin by 1200 dpi
        Dim PointX As Single = e.MarginBounds.Left + e.MarginBounds.Width - (ZoomWidth * 1.16)
        ' PointX sets the logo's right edge 0.16 × its drawn width inside the right margin. PointY
        ' sets its top 1.5 × its height above the top margin, so its bottom sits 30 units above
        ' the table. With the 180-wide example: x = 750 − 208.8 = 541.2 and y = 100 − 90 = 10.
        Dim PointY As Single = e.MarginBounds.Top - (ZoomHeight * 1.5)

        e.Graphics.DrawImage(myImage, PointX, PointY, ZoomWidth, ZoomHeight)
        ' Calibration Certificate        ' Print the Title,Subtitle
        lTitleLinePosition = e.MarginBounds.Top - (73.0! * ZoomsubPercent)

        ' The title's top sits 73 scaled units above the table (100 − 75.3 ≈ 24.7 in the example).
        ' It is centred on the midpoint of the left and right margins through the centre format.
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate01"), FontTitle, brushWhite, (e.MarginBounds.Right + e.MarginBounds.Left) / 2, lTitleLinePosition, MeasureFormatCenter)


        ' The title is measured again with the same font and format, inside a 1000-unit layout
        ' width, to get the width its underline must match.
        Dim sBusinessStringSize As SizeF = e.Graphics.MeasureString(g_ClsAppMessage.GetMessage("Certificate01"), FontTitle, 1000, MeasureFormatCenter)
        ' The underline ends lie half the measured width either side of the page centre. Storing
        ' them in Integer rounds them to whole units.
        Dim ileftline As Integer = (e.MarginBounds.Right + e.MarginBounds.Left) / 2 - sBusinessStringSize.Width / 2
        Dim irightline As Integer = (e.MarginBounds.Right + e.MarginBounds.Left) / 2 + sBusinessStringSize.Width / 2
        ' The underline runs FontTitle.Height below the title's top, just beneath its line of
        ' text, in the 2-unit pen.
        e.Graphics.DrawLine(BlackPen, ileftline, lTitleLinePosition + FontTitle.Height, irightline, lTitleLinePosition + FontTitle.Height)

        'Left Heading
        lLeftLine = e.MarginBounds.Left
        ' The label column spans from the left margin to lLeftParameter, 230 reference units wide
        ' (≈ 299.9 in the example). Every caption in it is bounded by lLeftParameter − lLeftLine.
        lLeftParameter = e.MarginBounds.Left + (230 * ZoomXPercent)
        ' This offset centres a FontData line vertically in a row; for example, a font Height of
        ' 16 in a 32-unit row gives 8. It is added after each row's top rule, so every text in a
        ' row starts at the same offset, whatever font it uses.
        Dim lLeftTopMargin As Single = (lineSpace - FontData.Height) / 2
        ' A fixed 2-unit indent, not scaled, that keeps left-aligned text off the rule to its
        ' left.
        Dim lLeftSideMargin As Single = 2
        ' Width of the value area: the margin width minus the label column, ≈ 650 − 199.9 = 450.1
        ' in the example.
        Dim lParaWidth As Single = e.MarginBounds.Width - (lLeftParameter - e.MarginBounds.Left)
        ' Horizontal centre of the value area, ≈ 299.9 + 225.1 = 525.0. It is the x origin
        ' whenever a full-width value is centred.
        CenterParameterWcolum = lLeftParameter + lParaWidth / 2

        ' Each table row follows one pattern: set y to Top + i × lineSpace, draw the rule on the
        ' row's top edge, add lLeftTopMargin, then draw the caption and value. Row 0 gets no top
        ' rule here because the frame rectangle drawn after the table supplies it.
        i = 0
        lTitleLinePosition = e.MarginBounds.Top
        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate02"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

        If m_frmCertificate.rdoLeft.Checked = True Then
            ' Left mode starts the value 2 units into the value area, since the expression reduces
            ' to lLeftParameter + 2. Centre mode centres it on CenterParameterWcolum. The same
            ' choice repeats for most values below; only the gas-name header rows are centred in
            ' both modes.
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtCalibratedDate_val.Text, FontData, brushWhite, lLeftLine + lLeftSideMargin + lLeftParameter - lLeftLine, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtCalibratedDate_val.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        ' Each rule is recomputed from Top rather than added to the previous y. Offsets such as
        ' lLeftTopMargin, already added to lTitleLinePosition, therefore never build up from row
        ' to row.
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)
        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Row 1 pairs the Certificate03 caption with the certificate number. Rows 2 and 3 follow
        ' the same form for customer name and address.
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate03"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtCertificateNumber.Text, FontData, brushWhite, lLeftLine + lLeftSideMargin + lLeftParameter - lLeftLine, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtCertificateNumber.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate04"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtCustomerNAME.Text, FontData, brushWhite, lLeftLine + lLeftSideMargin + lLeftParameter - lLeftLine, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtCustomerNAME.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate05"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtAddress.Text, FontData, brushWhite, lLeftLine + lLeftSideMargin + lLeftParameter - lLeftLine, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtAddress.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        ' Full-width rule on the top edge of row 4, closing the four header rows. Below it the
        ' value area is split into sub-columns.
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        ' Width of the merged caption column at the start of the value area: 129 reference units
        ' in rdoBZR mode, 108 otherwise (≈ 112.1 against ≈ 93.9 in the example).
        Dim lMergeColumnWidth As Single
        If m_frmCertificate.rdoBZR.Checked = True Then
            lMergeColumnWidth = 129 * ZoomXPercent
        Else
            lMergeColumnWidth = 108 * ZoomXPercent
        End If
        ' Narrow column after the merge column. It holds the short captions of the alarm rows, and
        ' together with the merge column it forms the caption span of the per-gas rows.
        Dim lvalueColumnWidth As Single = 30 * ZoomXPercent
        ' The value area left after the merge and value columns is split evenly among the gas
        ' columns. In the example without rdoBZR: (450.1 − 93.9 − 26.1) / 5 ≈ 66.0, or ≈ 82.5 with
        ' four columns. The columns sum back to lParaWidth, so the last column's right edge is the
        ' right margin and the frame.
        Dim GaslevelColumnWidth As Single = (lParaWidth - lMergeColumnWidth - lvalueColumnWidth) / ColumnCountForGX3R
        ' Width to the right of the merge column, equal to lParaWidth − lMergeColumnWidth (≈ 356.3
        ' in the example). The instrument rows print their values across it.
        Dim iRightWidth = e.MarginBounds.Width - ((lLeftParameter + lMergeColumnWidth) - e.MarginBounds.Left)

        ' Vertical rule between the merge column and the instrument values. It runs from the
        ' current row 4 down to Top + 9 × lineSpace, covering the five instrument rows drawn next.
        e.Graphics.DrawLine(penBlack, lLeftParameter + lMergeColumnWidth, lTitleLinePosition, lLeftParameter + lMergeColumnWidth, e.MarginBounds.Top + (9 * lineSpace))
        'Section Gas / Calibrator Info
        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Instrument block, one row each for caption keys Certificate07 to Certificate11. Each
        ' caption sits in the merge column, and its value in the area to the right.
        DrawStringResize(e, lMergeColumnWidth, g_ClsAppMessage.GetMessage("Certificate07"), FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, iRightWidth, m_frmCertificate.txtSerial_val.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            ' Centre mode centres the value on the midpoint of the area right of the merge column,
            ' lLeftParameter + lMergeColumnWidth + iRightWidth / 2.
            DrawStringResize(e, iRightWidth, m_frmCertificate.txtSerial_val.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + iRightWidth / 2, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        ' Inner rules in this block start at lLeftParameter, not at the left margin. The label
        ' column therefore stays one tall cell for the whole block, and its caption is drawn later
        ' on the block's middle row.
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)
        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        DrawStringResize(e, lMergeColumnWidth, g_ClsAppMessage.GetMessage("Certificate08"), FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, iRightWidth, m_frmCertificate.txtManufacturer_val.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, iRightWidth, m_frmCertificate.txtManufacturer_val.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + iRightWidth / 2, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)
        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        DrawStringResize(e, lMergeColumnWidth, g_ClsAppMessage.GetMessage("Certificate09"), FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, iRightWidth, m_frmCertificate.txtModel_val.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, iRightWidth, m_frmCertificate.txtModel_val.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + iRightWidth / 2, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)
        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        DrawStringResize(e, lMergeColumnWidth, g_ClsAppMessage.GetMessage("Certificate10"), FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, iRightWidth, m_frmCertificate.txtStation_val.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, iRightWidth, m_frmCertificate.txtStation_val.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + iRightWidth / 2, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)
        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        DrawStringResize(e, lMergeColumnWidth, g_ClsAppMessage.GetMessage("Certificate11"), FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, iRightWidth, m_frmCertificate.txtUser_val.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, iRightWidth, m_frmCertificate.txtUser_val.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + iRightWidth / 2, lTitleLinePosition, MeasureFormatCenter)
        End If


        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        ' Rule on the bottom edge of row 8, again stopping at the label column. Without rdoBZR, a
        ' full-width rule is drawn later at the same y to close the block.
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)
        'Section Gas Info        
        If m_frmCertificate.rdoBZR.Checked = True Then
            ' Alarm block, drawn only in rdoBZR mode: four rows, 9 to 12. These rules mark the
            ' left edge of each gas column over all four rows. The last column's right edge is the
            ' frame, so the loop draws no rule for it.
            For J = 0 To ColumnCountForGX3R - 1
                e.Graphics.DrawLine(penBlack, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * J), lTitleLinePosition, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * J), lTitleLinePosition + (4 * lineSpace))
            Next J

            lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
            ' Header row: the caption spans the merge and value columns and is centred on their
            ' combined midpoint. The alarm gas names to its right are centred in their cells in
            ' both alignment modes.
            DrawStringResize(e, lMergeColumnWidth + lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate18"), FontData, brushWhite, lLeftParameter + ((lMergeColumnWidth + lvalueColumnWidth) / 2), lTitleLinePosition, MeasureFormatCenter)

            ' Column k's centre is lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + k ×
            ' GaslevelColumnWidth + GaslevelColumnWidth / 2. The four calls that follow use k = 1
            ' to 4.
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1alarm.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2alarm.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3alarm.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4alarm.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5alarm.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)


            i = i + 1
            lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
            ' Merge-column divider for only the three level rows, 10 to 12. Row 9's header is left
            ' spanning both the merge and value columns.
            e.Graphics.DrawLine(penBlack, lLeftParameter + lMergeColumnWidth, lTitleLinePosition, lLeftParameter + lMergeColumnWidth, lTitleLinePosition + (3 * lineSpace))
            e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

            lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
            ' Each level row puts its short caption (Certificate13, then 14, then 15) centred in
            ' the value column, followed by one value per gas column.
            DrawStringResize(e, lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate13"), FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth / 2, lTitleLinePosition, MeasureFormatCenter)
            If m_frmCertificate.rdoLeft.Checked = True Then
                ' In left mode each cell starts at its column's left edge plus 2. The different
                ' grouping of parentheses in this first call gives the same number as the others.
                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1_1st.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0 + lLeftSideMargin), lTitleLinePosition, MeasureFormatLeft)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2_1st.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3_1st.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4_1st.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5_1st.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            Else
                ' Centre mode uses the column-centre formula. In the example without rdoBZR,
                ' column k = 2 gives ≈ 299.9 + 93.9 + 26.1 + 132.1 + 33.0 ≈ 585.0.
                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1_1st.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2_1st.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3_1st.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4_1st.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5_1st.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
            End If

            i = i + 1
            lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
            ' From here the rules start at the merge column's right edge. The merge column stays
            ' open and reads as one cell across rows 10 to 12.
            e.Graphics.DrawLine(penBlack, lLeftParameter + lMergeColumnWidth, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

            lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
            ' The merged caption is drawn on row 11, the middle of the three open rows, so it
            ' appears vertically centred in that cell.
            DrawStringResize(e, lMergeColumnWidth, g_ClsAppMessage.GetMessage("Certificate12"), FontSignData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            DrawStringResize(e, lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate14"), FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth / 2, lTitleLinePosition, MeasureFormatCenter)
            If m_frmCertificate.rdoLeft.Checked = True Then
                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1_2nd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0 + lLeftSideMargin), lTitleLinePosition, MeasureFormatLeft)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2_2nd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3_2nd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4_2nd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5_2nd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            Else
                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1_2nd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2_2nd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3_2nd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4_2nd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5_2nd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
            End If

            i = i + 1
            lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
            ' Rule on the top edge of row 12, the last level row, again leaving the merge column
            ' open.
            e.Graphics.DrawLine(penBlack, lLeftParameter + lMergeColumnWidth, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

            lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
            DrawStringResize(e, lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate15"), FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth / 2, lTitleLinePosition, MeasureFormatCenter)
            If m_frmCertificate.rdoLeft.Checked = True Then
                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1_3rd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0 + lLeftSideMargin), lTitleLinePosition, MeasureFormatLeft)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2_3rd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3_3rd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4_3rd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5_3rd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            Else
                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1_3rd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2_3rd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3_3rd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4_3rd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

                DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5_3rd.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
            End If

            ' The label-column caption for the instrument and alarm blocks goes on row 8, the
            ' middle of rows 4 to 12, which those blocks share.
            lTitleLinePosition = e.MarginBounds.Top + (8 * lineSpace) + lLeftTopMargin
            DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate06"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            ' i jumps to 13, the first row after the alarm block, and a full-width rule closes
            ' both blocks together.
            i = 13
            lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
            e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)
        Else
            ' Without the alarm block the label-column cell covers only rows 4 to 8, so its
            ' caption goes on row 6, the middle of that range.
            lTitleLinePosition = e.MarginBounds.Top + (6 * lineSpace) + lLeftTopMargin
            DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate06"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            ' i becomes 9, and this full-width rule draws over the shorter rule already on row 8's
            ' bottom edge.
            i = 9
            lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
            e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        End If

        ' Overall result row: row 9, or 13 in rdoBZR mode. Its value may use the whole value area.
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace) + lLeftTopMargin
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate16"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

        If m_frmCertificate.rdoLeft.Checked = True Then
            ' lLeftParameter + lLeftSideMargin is the same x as the longer expression used in the
            ' first four rows.
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtOverallResult_val.Text, FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtOverallResult_val.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        ' Full-width rule under the result row. i now indexes the first row of the zero block.
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        ' The zero block covers five rows starting at i. Its label-column caption goes on row i +
        ' 2, the middle one: for example row 12 when i is 10.
        lTitleLinePosition = e.MarginBounds.Top + ((i + 2) * lineSpace) + lLeftTopMargin
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate17"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

        ' Gas-column rules spanning the five zero rows. This block draws no merge-column divider,
        ' because each of its captions spans the merge and value columns together.
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        For J = 0 To ColumnCountForGX3R - 1
            e.Graphics.DrawLine(penBlack, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * J), lTitleLinePosition, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * J), lTitleLinePosition + (5 * lineSpace))
        Next J

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Header row: a left-aligned caption across the merge and value columns, with the zero gas
        ' names centred in their columns.
        DrawStringResize(e, lMergeColumnWidth + lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate18"), FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

        DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Zero.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

        DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Zero.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

        DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Zero.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

        DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Zero.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

        DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Zero.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Four data rows follow, with captions Certificate21 to Certificate24. Each reads one text
        ' box per gas from the matching Zero field group and uses the small FontSignData.
        DrawStringResize(e, lMergeColumnWidth + lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate21"), FontSignData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Zero_apply.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Zero_apply.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Zero_apply.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Zero_apply.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Zero_apply.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Zero_apply.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Zero_apply.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Zero_apply.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Zero_apply.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Zero_apply.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Second data row of the zero block, taking values from the Zero_before boxes.
        DrawStringResize(e, lMergeColumnWidth + lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate22"), FontSignData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Zero_before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Zero_before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Zero_before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Zero_before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Zero_before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Zero_before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Zero_before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Zero_before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Zero_before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Zero_before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Third data row, taking values from the Zero_after boxes.
        DrawStringResize(e, lMergeColumnWidth + lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate23"), FontSignData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Zero_after.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Zero_after.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Zero_after.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Zero_after.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Zero_after.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Zero_after.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Zero_after.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Zero_after.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Zero_after.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Zero_after.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
        End If


        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Fourth data row, taking values from the Zero_result boxes; its bottom rule closes the
        ' block.
        DrawStringResize(e, lMergeColumnWidth + lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate24"), FontSignData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Zero_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Zero_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Zero_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Zero_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Zero_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Zero_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Zero_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Zero_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Zero_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Zero_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        ' Full-width rule closing the zero block. i now points at the first span row (15, or 19 in
        ' rdoBZR mode).
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        ' The span block has six rows, so its caption goes on row i + 2.5, half a row below the
        ' third row, to sit at the block's vertical middle. For example, 17.5 × lineSpace below
        ' Top when i is 15. CSng turns the Double result of that expression back into Single.
        lTitleLinePosition = CSng(e.MarginBounds.Top + ((i + 2.5) * lineSpace) + lLeftTopMargin)
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate25"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        For J = 0 To ColumnCountForGX3R - 1
            ' Gas-column rules spanning all six span rows.
            e.Graphics.DrawLine(penBlack, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * J), lTitleLinePosition, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * J), lTitleLinePosition + (6 * lineSpace))
        Next J

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        DrawStringResize(e, lMergeColumnWidth + lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate18"), FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

        ' The span header lists the txtGas1 to txtGas5 names, centred in both alignment modes,
        ' like the other header rows.
        DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

        DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

        DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

        DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

        DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5.Text, FontData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' After the header come the Certificate26 row, with the Range boxes, and a Certificate21
        ' row, with the Cons boxes. The before, after and result rows that follow reuse the zero
        ' block's Certificate22 to Certificate24 captions.
        DrawStringResize(e, lMergeColumnWidth + lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate26"), FontSignData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Range.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Range.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Range.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Range.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Range.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Range.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Range.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Range.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Range.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Range.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
        End If


        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        DrawStringResize(e, lMergeColumnWidth + lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate21"), FontSignData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Cons.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Cons.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Cons.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Cons.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Cons.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Cons.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Cons.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Cons.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Cons.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Cons.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Span before row: values from the txtGasNBefore boxes.
        DrawStringResize(e, lMergeColumnWidth + lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate22"), FontSignData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1Before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2Before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3Before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4Before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5Before.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Span after row: values from the txtGasNAfter boxes.
        DrawStringResize(e, lMergeColumnWidth + lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate23"), FontSignData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1After.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2After.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3After.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4After.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5After.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1After.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2After.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3After.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4After.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5After.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, lLeftParameter, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Last span row: values from the span_result boxes.
        DrawStringResize(e, lMergeColumnWidth + lvalueColumnWidth, g_ClsAppMessage.GetMessage("Certificate24"), FontSignData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1span_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2span_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3span_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4span_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5span_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas1span_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 0) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas2span_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 1) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas3span_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 2) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas4span_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 3) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)

            DrawStringResize(e, GaslevelColumnWidth, m_frmCertificate.txtGas5span_result.Text, FontSignData, brushWhite, lLeftParameter + lMergeColumnWidth + lvalueColumnWidth + (GaslevelColumnWidth * 4) + (GaslevelColumnWidth / 2), lTitleLinePosition, MeasureFormatCenter)
        End If


        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        ' Full-width rule closing the span block. Six single-value rows follow, each with a bold
        ' caption in the label column and one value that may use the whole value area.
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Certificate32 row, taking its value from the txtLump_val box.
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate32"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtLump_val.Text, FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtLump_val.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Certificate33 row, taking its value from the txtbuzzer_val box.
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate33"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtbuzzer_val.Text, FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtbuzzer_val.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Certificate34 and Certificate35 rows take their values from the txtENV and txtOBSERV
        ' boxes.
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate34"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtENV.Text, FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtENV.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate35"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtOBSERV.Text, FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtOBSERV.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        ' Certificate36 row, replacement parts, followed by the Certificate37 row with the
        ' txtNextCal value.
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate36"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtReplaceParts.Text, FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtReplaceParts.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
        DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate37"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtNextCal.Text, FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, lParaWidth, m_frmCertificate.txtNextCal.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        ' Rule under the Certificate37 row. Without rdoBZR this is row 27, the table's last line,
        ' which the frame then draws over.
        e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

        ' rdoBZR mode adds two more single-value rows at the foot of the table, for the
        ' Certificate43 and Certificate44 captions.
        If m_frmCertificate.rdoBZR.Checked = True Then
            lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
            DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate43"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            If m_frmCertificate.rdoLeft.Checked = True Then
                DrawStringResize(e, lParaWidth, m_frmCertificate.txtcylinderPartNo.Text, FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            Else
                DrawStringResize(e, lParaWidth, m_frmCertificate.txtcylinderPartNo.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
            End If

            i = i + 1
            lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
            e.Graphics.DrawLine(penBlack, e.MarginBounds.Left, lTitleLinePosition, e.MarginBounds.Right, lTitleLinePosition)

            lTitleLinePosition = lTitleLinePosition + lLeftTopMargin
            DrawStringResize(e, lLeftParameter - lLeftLine, g_ClsAppMessage.GetMessage("Certificate44"), FontHead, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            If m_frmCertificate.rdoLeft.Checked = True Then
                DrawStringResize(e, lParaWidth, m_frmCertificate.txtValid.Text, FontData, brushWhite, lLeftParameter + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
            Else
                DrawStringResize(e, lParaWidth, m_frmCertificate.txtValid.Text, FontData, brushWhite, CenterParameterWcolum, lTitleLinePosition, MeasureFormatCenter)
            End If

            ' Only i advances after the last rdoBZR row, because that row's bottom edge is drawn
            ' by the frame rectangle that follows.
            i = i + 1
        End If

        ' The outer frame is drawn after all rules, in the 2-unit pen, so it covers the thin rules
        ' along the edges. Its height i × lineSpace equals the last row's bottom: 27 × 32 = 864
        ' normally, 33 × 26 = 858 in rdoBZR mode in the example.
        e.Graphics.DrawRectangle(BlackPen, e.MarginBounds.Left, e.MarginBounds.Top, e.MarginBounds.Width, i * lineSpace)

        lTitleLinePosition = e.MarginBounds.Top + (i * lineSpace)
        ' A full-height thick separator between the label column and the value area. It runs over
        ' all the partial rules that stop at lLeftParameter.
        e.Graphics.DrawLine(BlackPen, lLeftParameter, e.MarginBounds.Top, lLeftParameter, lTitleLinePosition)

        ' The confirmation lines start one text offset below the table's bottom edge.
        lTitleLinePosition = lTitleLinePosition + lLeftTopMargin

        ' strImagePath holds a checkbox character, not a path: a ticked box when chkConfirm is
        ' checked, an empty box otherwise. It is printed with FontContent, so how it looks depends
        ' on that font.
        If m_frmCertificate.chkConfirm.Checked = True Then
            strImagePath = "☑"
        Else
            strImagePath = "☐"
        End If
        e.Graphics.DrawString(strImagePath, FontContent, brushWhite, lLeftLine + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)

        ' The two confirmation texts sit 20 units right of the glyph, and the second sits 16 units
        ' lower. Both offsets are fixed units, not scaled with the margins.
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate38"), FontContent, brushWhite, lLeftLine + lLeftSideMargin + 20, lTitleLinePosition, MeasureFormatLeft)
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate45"), FontContent, brushWhite, lLeftLine + lLeftSideMargin + 20, lTitleLinePosition + 16, MeasureFormatLeft)

        i = i + 3

        'Section signature
        Dim sSingBorderLeftPostion, sSingBorderCenterPosition, sSingParaWidth As Single

        ' Signature block: captions end at 66% of the margin width, and values sit in the
        ' remaining 34%. In the example, 100 + 650 × 0.66 = 529, so the value column is 221 wide
        ' and centred at 639.5.
        sSingBorderLeftPostion = e.MarginBounds.Left + (e.MarginBounds.Width * 0.66)
        sSingBorderCenterPosition = (sSingBorderLeftPostion + e.MarginBounds.Right) / 2

        sSingParaWidth = e.MarginBounds.Right - sSingBorderLeftPostion

        ' The first signature row sits 64 scaled units below the confirmation line (≈ 66.1 in the
        ' example). Each later row steps 24 scaled units (≈ 24.8).
        lTitleLinePosition = lTitleLinePosition + (ZoomsubPercent * 64)
        ' The first signature row's y and the left margin plus 2 are saved in PointY and PointX.
        ' The user logo drawn at the end is anchored there.
        PointY = lTitleLinePosition : PointX = e.MarginBounds.Left + lLeftSideMargin
        ' Far alignment ends each caption at the column boundary, so longer captions grow to the
        ' left.
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate39"), FontSign, brushWhite, sSingBorderLeftPostion, lTitleLinePosition, MeasureFormatRigth)
        If m_frmCertificate.rdoLeft.Checked = True Then
            ' Signature values use FontSub and the signature column width. Left mode starts 2
            ' units inside the boundary; centre mode centres on the column.
            DrawStringResize(e, sSingParaWidth, m_frmCertificate.txtissue_val.Text, FontSub, brushWhite, sSingBorderLeftPostion + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, sSingParaWidth, m_frmCertificate.txtissue_val.Text, FontSub, brushWhite, sSingBorderCenterPosition, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = lTitleLinePosition + (ZoomsubPercent * 24)
        ' Second signature row: the Certificate40 caption with the company name box.
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate40"), FontSign, brushWhite, sSingBorderLeftPostion, lTitleLinePosition, MeasureFormatRigth)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, sSingParaWidth, m_frmCertificate.txtcompanyNAME.Text, FontSub, brushWhite, sSingBorderLeftPostion + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, sSingParaWidth, m_frmCertificate.txtcompanyNAME.Text, FontSub, brushWhite, sSingBorderCenterPosition, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = lTitleLinePosition + (ZoomsubPercent * 24)
        ' Third and fourth rows follow the same pattern with Certificate41 and Certificate42,
        ' ending with the txtSignature value.
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate41"), FontSign, brushWhite, sSingBorderLeftPostion, lTitleLinePosition, MeasureFormatRigth)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, sSingParaWidth, m_frmCertificate.txtExcuter.Text, FontSub, brushWhite, sSingBorderLeftPostion + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, sSingParaWidth, m_frmCertificate.txtExcuter.Text, FontSub, brushWhite, sSingBorderCenterPosition, lTitleLinePosition, MeasureFormatCenter)
        End If

        i = i + 1
        lTitleLinePosition = lTitleLinePosition + (ZoomsubPercent * 24)
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate42"), FontSign, brushWhite, sSingBorderLeftPostion, lTitleLinePosition, MeasureFormatRigth)
        If m_frmCertificate.rdoLeft.Checked = True Then
            DrawStringResize(e, sSingParaWidth, m_frmCertificate.txtSignature.Text, FontSub, brushWhite, sSingBorderLeftPostion + lLeftSideMargin, lTitleLinePosition, MeasureFormatLeft)
        Else
            DrawStringResize(e, sSingParaWidth, m_frmCertificate.txtSignature.Text, FontSub, brushWhite, sSingBorderCenterPosition, lTitleLinePosition, MeasureFormatCenter)
        End If

        ' The user logo is optional. When g_Setting.UserLogoPath does not name an existing file,
        ' this step is skipped and the page ends after the signature block.
        If System.IO.File.Exists(g_Setting.UserLogoPath) = True Then

            myImage = Image.FromFile(g_Setting.UserLogoPath)
            ImageWidth = myImage.Width
            ImageHeight = myImage.Height
            ' The user logo is normalised to 80 units tall with its ratio kept, so a 400 × 200
            ' image becomes 160 × 80.
            ZoomImage = 80 / ImageHeight
            VImageRatio = ImageWidth / ImageHeight
            ZoomHeight = ImageHeight * ZoomImage
            ZoomWidth = ZoomHeight * VImageRatio

            ' Moves the logo 24 scaled units in from the saved left anchor, ≈ 102 + 24.8 = 126.8
            ' in the example.
            PointX = PointX + (ZoomsubPercent * 24)

            ' Width is capped at 40% of the margin width, and the height is reduced to keep the
            ' ratio. With width 650 the cap is 260, so a 1000 × 100 logo, first sized 800 × 80,
            ' ends as 260 × 26.
            If ZoomWidth > e.MarginBounds.Width * 0.4 Then
                ZoomWidth = e.MarginBounds.Width * 0.4
                ZoomHeight = ZoomWidth / VImageRatio
            End If

            ' The logo's top is level with the first signature row, and it sits left of the
            ' signature captions.
            e.Graphics.DrawImage(myImage, PointX, PointY, ZoomWidth, ZoomHeight)

        End If
    End Sub
#End Region
End Class
