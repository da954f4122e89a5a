' Prints a DataGridView across as many pages as needed. The constructor reads the paper size, sums
' the widths of the visible columns and derives one scale factor, Rt, that fits the grid to the
' paper width. It then draws the column headers once into a bitmap, BMPH. DrawDataGridView is
' called once per page: it draws that header bitmap and then renders rows one at a time until the
' next row would run past the bottom margin. It returns True while rows remain, and CurRow carries
' the resume point from one call to the next. Text, combo box, check box, button, image and
' CalendarColumn cells are each drawn in their own way, with dates written as Japanese era dates.
Imports System.Drawing.Printing

''' <summary>
''' DataGridView用印刷クラス （一部流用）
''' </summary>
Class DataGridViewPrinter
    Dim DGV As DataGridView                         '印刷対象DGV
    Dim PD As PrintDocument                         '印刷ドキュメント

    ''' <summary>
    ''' Index of the first row not yet printed. Only the constructor sets it to zero, so printing
    ''' the same grid again needs a new instance.
    ''' </summary>
    Dim CurRow As Integer                           '現在の行
    Dim PW As Single                                '用紙横サイズ
    Dim PH As Single                                '用紙縦サイズ
    Dim LM As Single                                '左マージン
    Dim TM As Single                                '上マージン
    Dim RM As Single                                '右マージン
    Dim BM As Single                                '下マージン
    ''' <summary>
    ''' Scale from grid widths and heights to page size, computed once in the constructor and used
    ''' for every cell, font and row height.
    ''' </summary>
    Dim Rt As Single                                '拡大率
    Dim DGVW As Single                              'DGV幅
    Dim HdrH As Single                              'ヘッダー高さ
    ''' <summary>
    ''' Vertical position below the top margin where the next row goes. Each page starts it at HdrH.
    ''' </summary>
    Dim CurH As Single                              '現在までの高さ
    ''' <summary>
    ''' Unscaled width of each column, indexed like DGV.Columns. Hidden columns stay 0 and are
    ''' skipped when drawing, so they take no space on paper.
    ''' </summary>
    Dim ClmW() As Single                            '列幅
    Dim JCal As New System.Globalization.JapaneseCalendar '和暦
    ''' <summary>
    ''' Header row drawn once in the constructor and reused unchanged at the top of every page.
    ''' </summary>
    Dim BMPH As Bitmap                              'ヘッダー

    ''' <summary>
    ''' DGV印刷用コンストラクタ
    ''' </summary>
    ''' <param name="argDGV">対象DGV</param>
    ''' <param name="argPD">印刷ドキュメント</param>
    Public Sub New(ByVal argDGV As DataGridView, _
        ByVal argPD As PrintDocument)

        Try
            DGV = argDGV                                            '印刷対象DataGridView
            PD = argPD                                              '印刷ドキュメント
            CurRow = 0                                              '今回出力開始行は０行目から

            ' PaperSize always reports the portrait dimensions, so landscape swaps width and
            ' height to get the printable orientation.
            If PD.DefaultPageSettings.Landscape = False Then        'ページの向きが縦の場合
                PW = PD.DefaultPageSettings.PaperSize.Width         '用紙横幅
                PH = PD.DefaultPageSettings.PaperSize.Height        '用紙縦幅
            Else                                                    'ページの向きが横の場合
                PH = PD.DefaultPageSettings.PaperSize.Width         '用紙横幅
                PW = PD.DefaultPageSettings.PaperSize.Height        '用紙縦幅
            End If
            LM = 30                                                 '左余白
            TM = 30                                                 '上余白
            RM = 30                                                 '右余白
            BM = 30                                                 '下余白

            DGVW = 2                                                'DGV幅

            ' Sized to the grid's column count so ClmW(i) lines up with DGV.Columns(i) for both
            ' visible and hidden columns.
            ReDim Preserve ClmW(DGV.Columns.Count - 1)              '列幅

            For i As Integer = 0 To DGV.Columns.Count - 1           '各列について
                If DGV.Columns(i).Visible Then                      '列表示中なら
                    DGVW += DGV.Columns(i).Width                    'DGV幅に列幅を加算
                    If DGV.Columns(i).Visible Then                  '列可視なら
                        ClmW(i) = DGV.Columns(i).Width              '列幅を取得
                    Else                                            '列不可視なら
                        ClmW(i) = 0                                 '列幅０
                    End If
                End If
            Next

            ' Available paper width divided by grid width. For example, a paper width of 827
            ' leaves 765 after the margins and the 2, and two columns of 300 and 200 give DGVW
            ' 502, so Rt is about 1.52.
            Rt = (PW - RM - LM - 2) / DGVW                          '拡大率
            ' The cap stops a narrow grid from being blown up. With columns totalling 200, the
            ' ratio would be about 3.8 and is held at 2.
            If Rt > 2 Then Rt = 2                                   '２以下

            ' CInt rounds the scaled header height to a whole number, so the header bitmap and the
            ' row positions below it fall on whole units.
            HdrH = CInt(DGV.ColumnHeadersHeight * Rt)               'ヘッダー高さ
            ' The extra pixel of width leaves room for the right-hand border line, because
            ' DrawRectangle draws one pixel beyond X plus Width.
            BMPH = New Bitmap(CInt(DGVW * Rt) + 1, CInt(HdrH))      'ヘッダー用BMP作成
            Using GH As Graphics = Graphics.FromImage(BMPH)         'ヘッダーGrfx作成
                ' Running left edge in unscaled grid units. It is multiplied by Rt at each use, so
                ' rounding does not pile up across columns.
                Dim BC As Single = 0
                For i As Integer = 0 To (DGV.Columns.Count - 1)     'ヘッダー描画

                    If DGV.Columns(i).Visible Then                  '列が可視であれば

                        Dim ChdrC As DataGridViewHeaderCell         'ヘッダーセル
                        ChdrC = DGV.Columns(i).HeaderCell           'セル取得
                        Dim SF As New StringFormat                  '文字配置

                        SF.Alignment = StringAlignment.Center       '中央寄せ
                        SF.LineAlignment = StringAlignment.Center   '中央寄せ
                        ' recH is the full cell, used for the fill and the border. MrecH, just
                        ' below, is inset by one unit so the text does not sit on the border line.
                        Dim recH As RectangleF = _
                            New RectangleF(BC * Rt, 0, ClmW(i) * Rt, HdrH) '長方形
                        Dim MrecH As RectangleF = _
                            New RectangleF(BC * Rt + 1, 1, ClmW(i) * Rt - 1, HdrH - 1) 'マージン込み長方形

                        BC += ClmW(i)                               '次の列開始位置

                        ' Font sizes are scaled and rounded to whole points. A 9-point header with
                        ' Rt 1.5 gives CInt(13.5), which rounds to 14.
                        Dim fnt As New Font( _
                            ChdrC.InheritedStyle.Font.FontFamily, _
                            CInt(ChdrC.InheritedStyle.Font.Size * Rt), _
                            ChdrC.InheritedStyle.Font.Style)        'フォントスタイル
                        Dim SldB As New SolidBrush( _
                            ChdrC.InheritedStyle.BackColor)         '背景色
                        Dim FgB As New SolidBrush( _
                            ChdrC.InheritedStyle.ForeColor)         '文字色

                        ' Maps the grid's nine content alignments onto StringFormat. NotSet and
                        ' any other value keep the centred alignment set just above.
                        Select Case ChdrC.InheritedStyle.Alignment  '配置IDに応じて
                            Case DataGridViewContentAlignment.BottomLeft
                                SF.Alignment = StringAlignment.Near
                                SF.LineAlignment = StringAlignment.Far
                            Case DataGridViewContentAlignment.BottomCenter
                                SF.Alignment = StringAlignment.Center
                                SF.LineAlignment = StringAlignment.Far
                            Case DataGridViewContentAlignment.BottomRight
                                SF.Alignment = StringAlignment.Far
                                SF.LineAlignment = StringAlignment.Far
                            Case DataGridViewContentAlignment.MiddleLeft
                                SF.Alignment = StringAlignment.Near
                                SF.LineAlignment = StringAlignment.Center
                            Case DataGridViewContentAlignment.MiddleCenter
                                SF.Alignment = StringAlignment.Center
                                SF.LineAlignment = StringAlignment.Center
                            Case DataGridViewContentAlignment.MiddleRight
                                SF.Alignment = StringAlignment.Far
                                SF.LineAlignment = StringAlignment.Center
                            Case DataGridViewContentAlignment.TopLeft
                                SF.Alignment = StringAlignment.Near
                                SF.LineAlignment = StringAlignment.Near
                            Case DataGridViewContentAlignment.TopCenter
                                SF.Alignment = StringAlignment.Center
                                SF.LineAlignment = StringAlignment.Near
                            Case DataGridViewContentAlignment.TopRight
                                SF.Alignment = StringAlignment.Far
                                SF.LineAlignment = StringAlignment.Near
                        End Select

                        ' Text wraps only when WrapMode is explicitly True. NotSet and False both
                        ' print a single clipped line.
                        If ChdrC.InheritedStyle.WrapMode _
                                <> DataGridViewTriState.True Then
                            SF.FormatFlags = StringFormatFlags.NoWrap 'クリップは折り返し無しに設定
                        End If

                        ' Value, not FormattedValue, which throws under Mono for the header's row -1.
                        Dim TX As String = _
                            CStr(ChdrC.Value) '文字列

                        GH.FillRectangle(SldB, recH)                '背景色塗り
                        GH.DrawString(TX, fnt, FgB, MrecH, SF)      '文字描画
                        GH.DrawRectangle(Pens.Black, recH.X, recH.Y, recH.Width, recH.Height) '枠線描画
                        ' These GDI objects are created for each column, so each one is freed
                        ' before the next column.
                        fnt.Dispose() : SldB.Dispose() : FgB.Dispose() : SF.Dispose()

                    End If
                Next
            End Using

        Catch ex As Exception
            ' Any failure here is only logged. BMPH can then be left unset, and DrawDataGridView
            ' fails inside its own Try and returns False.
            Debug.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' DGVを印刷用Grfxオブジェクトに描画
    ''' </summary>
    ''' <param name="G">印刷用Grfxオブジェクト</param>
    ''' <returns>続きのページがあればTrue</returns>
    Public Function DrawDataGridView(ByVal G As Graphics) As Boolean

        ' Used only by the image-column branch to turn a cell value into an Image.
        Dim icv As ImageConverter = New ImageConverter              'Icon⇒Bitmap変換用

        Try

            ' Each page restarts the vertical position just under the header bitmap, which is
            ' redrawn at the top of every page.
            CurH = HdrH                                             'ヘッダー高さ取得

            G.DrawImage(BMPH, _
                New RectangleF(LM, TM, BMPH.Width, BMPH.Height))    'ヘッダーを出力

            For RowC As Integer = 0 To DGV.Rows.Count - 1           '行数分繰り返し
                ' The loop always walks from row 0 but skips rows already printed on earlier
                ' pages, resuming at CurRow.
                If RowC >= CurRow Then                              '未印刷行なら
                    Dim RowH As Single                              '印刷行高さ
                    ' Row height is scaled and rounded, the same way as HdrH, so each row bitmap
                    ' is a whole number of units high.
                    RowH = CInt(DGV.Rows(RowC).Height * Rt)         '高さを拡大率考慮

                    ' Stops the page when the next row would cross the bottom margin. For example,
                    ' with PH 1169 and both margins 30, rows are placed while CurH plus RowH stays
                    ' at or under 1109.
                    If CurH + RowH > PH - TM - BM Then              '用紙に収まり切らないなら
                        ' CurRow already points at this row, so the next call starts the new page
                        ' with it.
                        Return True                                 '印刷完了しておらず
                    Else                                            '出力できそうなら
                        CurRow += 1                                 '出力対象行を一つ増やす

                        ' One bitmap per row, with an extra unit in each direction so the right
                        ' and bottom border lines are not clipped.
                        Dim bmp As New Bitmap(CInt(DGVW * Rt) + 1, CInt(RowH) + 1) 'ボックス
                        Using GC As Graphics = Graphics.FromImage(bmp) 'Grfx作成

                            Dim BC As Single = 0                    '列開始位置
                            For ColC As Integer = 0 To (DGV.Columns.Count - 1)

                                If DGV.Columns(ColC).Visible Then   '列が可視であれば

                                    Dim CellX As DataGridViewCell   'セル
                                    CellX = DGV(ColC, RowC)         'セル取得
                                    Dim SF As New StringFormat      '文字配置

                                    SF.Alignment = StringAlignment.Center 'デフォルト中央寄せ
                                    SF.LineAlignment = StringAlignment.Center 'デフォルト中央寄せ

                                    ' As in the header, recH bounds the fill, the border and the
                                    ' image, and MrecH is the one-unit inset used for text.
                                    Dim recH As RectangleF = _
                                        New RectangleF(BC * Rt, 0, ClmW(ColC) * Rt, RowH) '長方形
                                    Dim MrecH As RectangleF = _
                                        New RectangleF(BC * Rt + 1, 1, ClmW(ColC) * Rt - 1, RowH - 1) 'マージン込み長方形

                                    BC += ClmW(ColC)                'セル開始位置更新

                                    Dim SldB As New SolidBrush( _
                                        CellX.InheritedStyle.BackColor) '背景色だよ～
                                    Dim FgB As New SolidBrush( _
                                        CellX.InheritedStyle.ForeColor) '文字色
                                    Dim fnt As Font                 'フォント宣言

                                    GC.FillRectangle(SldB, recH)    '背景埋め

                                    'DGVの列がテキスト系の場合
                                    If TypeOf DGV.Columns(ColC) Is DataGridViewTextBoxColumn _
                                            OrElse TypeOf DGV.Columns(ColC) Is DataGridViewComboBoxColumn Then

                                        fnt = New Font(CellX.InheritedStyle.Font.FontFamily, _
                                                CInt(CellX.InheritedStyle.Font.Size * Rt), _
                                                CellX.InheritedStyle.Font.Style) 'フォント設定

                                        Select Case CellX.InheritedStyle.Alignment  '配置IDに応じて

                                            Case DataGridViewContentAlignment.BottomLeft
                                                SF.Alignment = StringAlignment.Near
                                                SF.LineAlignment = StringAlignment.Far
                                            Case DataGridViewContentAlignment.BottomCenter
                                                SF.Alignment = StringAlignment.Center
                                                SF.LineAlignment = StringAlignment.Far
                                            Case DataGridViewContentAlignment.BottomRight
                                                SF.Alignment = StringAlignment.Far
                                                SF.LineAlignment = StringAlignment.Far
                                            Case DataGridViewContentAlignment.MiddleLeft
                                                SF.Alignment = StringAlignment.Near
                                                SF.LineAlignment = StringAlignment.Center
                                            Case DataGridViewContentAlignment.MiddleCenter
                                                SF.Alignment = StringAlignment.Center
                                                SF.LineAlignment = StringAlignment.Center
                                            Case DataGridViewContentAlignment.MiddleRight
                                                SF.Alignment = StringAlignment.Far
                                                SF.LineAlignment = StringAlignment.Center
                                            Case DataGridViewContentAlignment.TopLeft
                                                SF.Alignment = StringAlignment.Near
                                                SF.LineAlignment = StringAlignment.Near
                                            Case DataGridViewContentAlignment.TopCenter
                                                SF.Alignment = StringAlignment.Center
                                                SF.LineAlignment = StringAlignment.Near
                                            Case DataGridViewContentAlignment.TopRight
                                                SF.Alignment = StringAlignment.Far
                                                SF.LineAlignment = StringAlignment.Near
                                        End Select

                                        If CellX.InheritedStyle.WrapMode _
                                                <> DataGridViewTriState.True Then
                                            SF.FormatFlags = StringFormatFlags.NoWrap 'クリップは折り返し無しに設定
                                        End If

                                        Dim TX As String            '文字列

                                        ' DBNull cells print only their background and border.
                                        If IsDBNull(CellX.Value) = False Then
                                            TX = CStr(CellX.FormattedValue)
                                            GC.DrawString(TX, fnt, FgB, MrecH, SF) '文字描画
                                        End If
                                        fnt.Dispose()

                                        '列がチェックボックスセルであれば
                                    ElseIf TypeOf DGV.Columns(ColC) Is DataGridViewCheckBoxColumn Then

                                        ' Only checked cells print a mark. Unchecked and DBNull
                                        ' cells stay empty.
                                        If Not IsDBNull(CellX.Value) AndAlso CBool(CellX.Value) = True Then ' オン

                                            ' 2つの四角の大きさが異なるので
                                            GC.DrawString("□", New Font("MS UI Gothic", 8), Brushes.Black, recH, SF)
                                            ' Drawn with the same centred StringFormat and the
                                            ' same rectangle as the box, so the mark lands over
                                            ' it.
                                            GC.DrawString("V", New Font("MS UI Gothic", 8), Brushes.Black, recH, SF)

                                        End If

                                        '列がボタンセルであれば
                                    ElseIf TypeOf DGV.Columns(ColC) Is DataGridViewButtonColumn Then

                                        If IsDBNull(CellX.Value) = False Then
                                            Dim TX As String 'テキスト
                                            ' A Button value prints its Text, any other value its
                                            ' formatted text, in a fixed 8-point font that is not
                                            ' scaled by Rt.
                                            Dim Btn As Button = TryCast(CellX.Value, Button)
                                            TX = If(Btn IsNot Nothing, Btn.Text, CStr(CellX.FormattedValue)) 'テキスト設定
                                            GC.DrawString(TX, New Font("MS UI Gothic", 8), FgB, MrecH, SF) 'ボタン文字印刷
                                        End If

                                        '列がイメージセルであれば
                                    ElseIf TypeOf DGV.Columns(ColC) Is DataGridViewImageColumn Then

                                        If IsDBNull(CellX.Value) = False Then

                                            Try
                                                ' ImageConverter converts from a byte array. A value
                                                ' it cannot convert throws, and the empty Catch
                                                ' leaves the cell with only its background and
                                                ' border.
                                                Dim ClmI As Image = CType(icv.ConvertFrom(CellX.Value), Image) '変換
                                                GC.DrawImage(ClmI, recH) '描画
                                            Catch ex As Exception
                                            End Try

                                        End If

                                        '列が日付セルであれば
                                    ElseIf TypeOf DGV.Columns(ColC) Is CalendarColumn Then
                                        ' Dates equal to 1900/1/1 print as blank.
                                        ' CalendarCell.InitializeEditingControl puts that date
                                        ' into the editor for a null cell, so it stands for no
                                        ' date.
                                        If CellX.Value Is Nothing = False AndAlso IsDBNull(CellX.Value) = False Then
                                            Dim d As Date = CellX.Value
                                            If d <> DateValue("1900/1/1") Then
                                                Dim TX As String    '文字列
                                                ' Dates from 2019/05/01 onward take the Reiwa
                                                ' prefix, with the year counted as Year minus 2018.
                                                ' For example, 2020/03/05 prints as 令2/03/05.
                                                If d >= DateValue("2019/05/01") Then
                                                    TX = "令" & (d.Year - 2018).ToString() & d.ToString("/MM/dd")
                                                Else
                                                    ' JapaneseCalendar numbers its eras 1 to 4 for Meiji
                                                    ' through Heisei, and every date reaching this point
                                                    ' is earlier than the Reiwa cutoff. For example,
                                                    ' 1990/01/15 is era 4, year 2, and prints as
                                                    ' 平2/01/15. Dates earlier than the calendar supports
                                                    ' make GetEra throw, which lands in the outer Catch.
                                                    Select Case JCal.GetEra(d)
                                                        Case 1
                                                            TX = "明"
                                                        Case 2
                                                            TX = "大"
                                                        Case 3
                                                            TX = "昭"
                                                        Case Else
                                                            TX = "平"
                                                    End Select
                                                    ' The year is printed without padding, whereas
                                                    ' CalendarCell.Paint pads it to two digits, so the
                                                    ' screen shows 令02/03/05 where the page shows
                                                    ' 令2/03/05.
                                                    TX = TX & JCal.GetYear(d).ToString() & d.ToString("/MM/dd")
                                                End If
                                                Dim CFont As New Font(CellX.InheritedStyle.Font.FontFamily, _
                                                        CInt(CellX.InheritedStyle.Font.Size * Rt), _
                                                        CellX.InheritedStyle.Font.Style) 'フォント設定

                                                GC.DrawString(TX, CFont, FgB, MrecH, SF) '文字描画
                                                CFont.Dispose()
                                            End If
                                        End If
                                    Else
                                        'よくわからん種類の列であれば特に何もしない

                                    End If

                                    GC.DrawRectangle(Pens.Black, recH.X, recH.Y, recH.Width, recH.Height) '枠線描画
                                    SldB.Dispose() : FgB.Dispose() : SF.Dispose()

                                End If
                            Next

                        End Using

                        ' Rows stack directly under the header because CurH starts at HdrH and
                        ' grows by each row's height.
                        G.DrawImage(bmp, New RectangleF(LM, _
                            CurH + TM, bmp.Width, bmp.Height))      'DGVを描画
                        bmp.Dispose()

                        CurH += RowH                                '今回最終高さ
                    End If
                End If
            Next

        Catch ex As Exception
            ' Any exception ends the job: returning False reports no more pages, so rows after the
            ' failure are not printed.
            Debug.WriteLine(ex.ToString)
            Return False                                            '印刷完了
        End Try

        ' Reached once every row has been placed, so no further page is needed.
        Return False                                                '印刷完了


    End Function

End Class
