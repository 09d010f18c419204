Option Strict Off
Option Explicit On

Imports DockingE2.General
Imports VB = Microsoft.VisualBasic

Partial Public Class LogHeader
  Inherits System.Windows.Forms.UserControl

#Region "Variable"

#End Region

#Region "Print"

  Private Sub btnPrintDetail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrintDetail.Click
    Dim sMsg As String     ' Lưu trữ thông báo trả về từ viện MessageManger.
    Dim myStream As IO.MemoryStream ' Memory stream.
    Dim MyPrintDocument As Printing.PrintDocument ' Tài liệu in.
    Dim Printer_name As String  ' Tên máy in.

    Try

      ' Hiển thị thông báo hỏi người dùng có thực hiện in hay không.
      sMsg = g_ClsAppMessage.GetMessage("Message037")
      If MessageBox.Show(sMsg, Application.ProductName, _
        MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub

      ' Kiểm tra có máy in được chọn.
      If g_ClsOther.ExistPrinter(g_Setting.Printer) Then
        ' Có máy in được chọn.
        Printer_name = g_Setting.Printer
      Else
        ' An empty name leaves PrintDocument on the system default printer.
        Printer_name = ""
      End If

      ' Thiết lập memory stream.
      myStream = MakeLogStream_SM(",")

      ' In Real time log SM.
      m_SRforPrint = New IO.StreamReader(myStream)

      ' Gọi lệnh in.
      MyPrintDocument = New Printing.PrintDocument

      ' Kiểm tra có máy in được chọn.
      If Not Printer_name = "" Then MyPrintDocument.PrinterSettings.PrinterName = Printer_name

      ' Căn lề.
      MyPrintDocument.DefaultPageSettings.Margins.Left = 10
      ' Margins are in hundredths of an inch.
      MyPrintDocument.DefaultPageSettings.Margins.Right = 40
      MyPrintDocument.DefaultPageSettings.Margins.Top = 40
      MyPrintDocument.DefaultPageSettings.Margins.Bottom = 80

      ' Đặt hướng giấy in là chiều ngang hay thẳng đứng.
      'Bằng false là chiều thẳng đứng.
      'Bằng true là nằm ngang.
      ' set giấy in đứng khi in RealTime Log.
      MyPrintDocument.DefaultPageSettings.Landscape = False
      MyPrintDocument.DocumentName = Application.ProductName
      ' Tạo hàm xử lý sự kiện PrintPage.
      AddHandler MyPrintDocument.PrintPage, AddressOf pdcList_Print_SM
      Try

        ' Thực hiện in.
        MyPrintDocument.Print()
      Catch excpt As System.ComponentModel.Win32Exception
        'The In dialog was cancelled.
      End Try


    Catch ex As Exception
      g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
      sMsg = g_ClsAppMessage.GetMessage("Message000")
      MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub
  ''' <summary>
  ''' HasMorePages is never set, so output is one page. Rows past the bottom margin are not carried
  ''' onto another page.
  ''' </summary>
  Private Sub pdcList_Print_SM(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
    Dim Cnt_R As Integer = 0                        ' Biến đếm số dòng.

    Dim fnt_title As New Font(System.Windows.Forms.SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
    Dim fnt_header As New Font(System.Windows.Forms.SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
    Dim Font As New Font(System.Windows.Forms.SystemInformation.MenuFont.Name, 11, FontStyle.Regular)
    Dim brush As Brush = New SolidBrush(Color.Black)

    ' Định dạng chuổi.
    Dim fmt_L As New StringFormat()                 ' Chuỗi căn lề trái.
    Dim fmt_R As New StringFormat()                 ' Chuỗi căn lề phải.
    ' These are Integers, so the height is rounded on assignment. For example, 17.6 + 2 becomes
    ' 20.
    Dim lineHeight_F, lineHeight_I As Integer
    Dim d_now, Row_txt As String

    ' Căn lề trái.
    fmt_L.Alignment = StringAlignment.Near
    fmt_R.Alignment = StringAlignment.Far

    ' Chiều cao dòng.
    lineHeight_F = Font.GetHeight(e.Graphics) + 2
    lineHeight_I = CInt(lineHeight_F)


    ' Title.
    Row_txt = m_SRforPrint.ReadLine()
    ' "G" is the general date/time pattern of the current culture.
    d_now = Format(Now, "G")
    e.Graphics.DrawString(Row_txt, fnt_title, brush, _
        e.MarginBounds.Left, e.MarginBounds.Top + Cnt_R * lineHeight_I, fmt_L)

    ' Ngày tháng năm giờ.
    e.Graphics.DrawString(d_now, fnt_header, brush, _
        e.MarginBounds.Right, e.MarginBounds.Top + Cnt_R * lineHeight_I, fmt_R)

    ' Skips the title row plus three blank rows before the system line.
    Cnt_R += 4

    Call DrawReportHeader_SM(Cnt_R, e)


  End Sub
  ''' <summary>
  ''' cnt_r counts rows, but the Y positions here use this method's own line height from Me.Font,
  ''' not the 11pt font of the caller.
  ''' </summary>
  Private Sub DrawReportHeader_SM(ByRef cnt_r As Integer, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
    Dim brush As Brush = New SolidBrush(Color.Black)
    Dim text As String
    Dim startX As Integer
    Dim startY As Integer
    Dim pen As Pen = New Pen(Color.Black, 1)
    Dim pen_2 As Pen = New Pen(Color.Black, 2)
    Dim FontDetail As Font      ' Font của chi tiết.

    ' Font chi tiết, font chữ nhỏ hơn với chữ ở tiêu đề.
    FontDetail = Me.Font

    ' Định dạng chuổi.
    Dim fmt_L As New StringFormat()     ' Chuỗi căn lề trái.
    Dim fmt_R As New StringFormat()     ' Chuỗi căn lề phải.
    Dim fmt_M As New StringFormat()     ' Chuỗi căn lề giữa.

    Dim lineHeight_F, lineHeight_I As Integer

    Dim str1, str2, url As String
    Dim i, j As Integer

    ' Căn lề trái.
    fmt_L.Alignment = StringAlignment.Near
    fmt_R.Alignment = StringAlignment.Far
    fmt_M.Alignment = StringAlignment.Center

    ' Chiều cao dòng.
    lineHeight_F = FontDetail.GetHeight(e.Graphics) + 2
    lineHeight_I = CInt(lineHeight_F)

    ' Draw system infor
    text = m_SRforPrint.ReadLine()

    startY = e.MarginBounds.Top + cnt_r * lineHeight_I
    startX = e.MarginBounds.Left

    ' Every line read here needs a comma. With none, or at end of stream, InStr gives 0 and Left
    ' gets length -1, which throws.
    str1 = VB.Left(text, InStr(text, ",") - 1)    ' Lấy chuỗi trước ký tự ','.
    str2 = VB.Mid(text, InStr(text, ",") + 1)     ' Lấy chuỗi sau ký tự ','.
    url = str2                            ' Dùng biến url để truyền giá trị.

    'Draw with title
    e.Graphics.DrawString(str1, FontDetail, brush, startX, startY, fmt_L)
    ' The value column always starts 300 units right of the left margin.
    e.Graphics.DrawString(url, FontDetail, brush, startX + 300, startY, fmt_L)

    cnt_r += 1

    ' Draw gach canh
    startY = CInt(startY + FontDetail.GetHeight(e.Graphics))
    e.Graphics.DrawLine(pen, e.MarginBounds.Left, startY, e.MarginBounds.Right, startY)

    ' Draw general information for SM
    For j = 1 To 4
      text = m_SRforPrint.ReadLine()

      startY = e.MarginBounds.Top + cnt_r * lineHeight_I
      startX = e.MarginBounds.Left

      str1 = VB.Left(text, InStr(text, ",") - 1)    ' Lấy chuỗi trước ký tự ','.
      str2 = VB.Mid(text, InStr(text, ",") + 1)     ' Lấy chuỗi sau ký tự ','.
      url = str2                                    ' Dùng biến url để truyền giá trị.
      e.Graphics.DrawString(str1, FontDetail, brush, startX, startY, fmt_L)
      e.Graphics.DrawString(url, FontDetail, brush, startX + 300, startY, fmt_L)

      cnt_r += 1
    Next

    cnt_r += 1

    ' Vẽ đường cách trên đầu dòng.
    Dim chk As Boolean = True

    ' Item row format is name,set,measured,unit,MemP[,VarP[,comment]]. The first four fields must
    ' each end in a comma.
    Do
      '------------ Cột tên chi tiết ------------
      text = m_SRforPrint.ReadLine()

      ' Both an empty line and end of stream (Nothing = "" is True) end the table.
      If text = "" Then Exit Do

      ' Tọa độ điểm bắt đầu vẽ.
      startY = e.MarginBounds.Top + cnt_r * lineHeight_I
      startX = e.MarginBounds.Left

      str1 = VB.Left(text, InStr(text, ",") - 1)    ' Lấy chuỗi trước ký tự ','.
      text = VB.Mid(text, InStr(text, ",") + 1)     ' Thiết lập lại chuỗi sau ký tự ','.
      e.Graphics.DrawString(str1, FontDetail, brush, startX, startY, fmt_L)


      '------------ Cột Set ------------
      str1 = VB.Left(text, InStr(text, ",") - 1)    ' Lấy chuỗi trước ký tự ','.
      text = VB.Mid(text, InStr(text, ",") + 1)     ' Thiết lập lại chuỗi sau ký tự ','.
      ' Columns from here are centred on fixed offsets 150, 270, 390, 510, 630 and 750.
      e.Graphics.DrawString(str1, FontDetail, brush, startX + 150, startY, fmt_M)

      '------------ Cột Measurement ------------
      str1 = VB.Left(text, InStr(text, ",") - 1)    ' Lấy chuỗi trước ký tự ','.
      text = VB.Mid(text, InStr(text, ",") + 1)     ' Thiết lập lại chuỗi sau ký tự ','.
      e.Graphics.DrawString(str1, FontDetail, brush, startX + 270, startY, fmt_M)

      '------------ Cột Unit ------------
      str1 = VB.Left(text, InStr(text, ",") - 1)    ' Lấy chuỗi trước ký tự ','.
      text = VB.Mid(text, InStr(text, ",") + 1)     ' Thiết lập lại chuỗi sau ký tự ','.
      e.Graphics.DrawString(str1, FontDetail, brush, startX + 390, startY, fmt_M)

      '------------ Cột MemP ------------
      If InStr(text, ",") Then
        str1 = VB.Left(text, InStr(text, ",") - 1)   ' Lấy chuỗi trước ký tự ','.
        text = VB.Mid(text, InStr(text, ",") + 1)    ' Thiết lập lại chuỗi sau ký tự ','.

      Else
        str1 = text
        text = ""
      End If

      e.Graphics.DrawString(str1, FontDetail, brush, startX + 510, startY, fmt_M)

      '------------ Cột VarP ------------
      If text <> "" Then
        If InStr(text, ",") Then
          str1 = VB.Left(text, InStr(text, ",") - 1)   ' Lấy chuỗi trước ký tự ','.
          text = VB.Mid(text, InStr(text, ",") + 1)    ' Thiết lập lại chuỗi sau ký tự ','.
        Else
          str1 = text
          text = ""
        End If
        e.Graphics.DrawString(str1, FontDetail, brush, startX + 630, startY, fmt_M)
      End If

      '------------ Cột Comment ------------
      If text <> "" Then
        ' The comment is the whole rest of the line, so it may itself contain commas.
        str1 = text    ' Lấy chuỗi trước ký tự ','.
        e.Graphics.DrawString(str1, FontDetail, brush, startX + 750, startY, fmt_M)
      End If

      ' ----- Vẽ đường thẳng ngang. -----
      If chk Then
        startY = CInt(startY + FontDetail.GetHeight(e.Graphics))
        e.Graphics.DrawLine(pen, e.MarginBounds.Left, startY, e.MarginBounds.Right, startY)
        chk = False
      End If

      cnt_r += 1
    Loop

    ' Dong line cuoi de ket thuc.
    startY = CInt(startY + FontDetail.GetHeight(e.Graphics) * 2)
    e.Graphics.DrawLine(pen_2, e.MarginBounds.Left, startY, e.MarginBounds.Right, startY)

    ' This value is returned ByRef but the caller does not use it further.
    cnt_r += 2

  End Sub

#End Region


End Class
