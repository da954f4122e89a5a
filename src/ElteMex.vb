''' <summary>
''' Japanese-era date entry control: a label shows the era, and a six-digit masked box holds the era
''' year, month and day as YYMMDD, while Value carries the Gregorian date. Setting Value goes
''' through _SetVal, which renders the era and the digits. Typing digits or pressing M, T, S, H or R
''' goes through _MakeDate, which clamps the digits to the era's range, parses the Japanese date
''' string and raises ValueChanged. _CurDt and _CurGen are the shared state; an empty era, the date
''' 1900/1/1 and "000000" together stand for no date. Context-menu items set preset dates, and _Resz
''' sizes the box from its font using the graphics built in the constructor.
''' </summary>
Public Class ElteMex

    ''' <summary>
    ''' Reads _CurDt directly. The setter renders through _SetVal, which turns Date.MinValue or any
    ''' 1900 date into 1900/1/1, so the value read back can differ from the one set. The setter
    ''' raises no event itself.
    ''' </summary>
    Public Property Value() As Date
        Get
            Return _CurDt
        End Get
        Set(ByVal value As Date)
            Try
                _CurDt = value
                _SetVal()
            Catch ex As Exception
                Debug.WriteLine(ex.ToString)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Copies the color onto the era label and the digit box so the whole control shows one
    ''' background. Overloads hides the base property, so only calls typed as ElteMex reach this
    ''' setter.
    ''' </summary>
    Public Overloads Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            Try
                MyBase.BackColor = value
                _TB_Dt.BackColor = value
                _L_Gen.BackColor = value
            Catch ex As Exception
                Debug.WriteLine(ex.ToString)
            End Try
        End Set
    End Property

    Public Overloads Property Font As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As Font)
            Try
                MyBase.Font = value
                ' The inner controls get bold copies at the same family and size. _Resz has to run
                ' afterwards because the box size is measured from this font.
                _TB_Dt.Font = New Font(value.FontFamily, value.Size, FontStyle.Bold)
                _L_Gen.Font = New Font(value.FontFamily, value.Size, FontStyle.Bold)
                _Resz()
            Catch ex As Exception
                Debug.WriteLine(ex.ToString)
            End Try
        End Set
    End Property

#Region "FUNCTIONS"
    ''' <summary>
    ''' Renders _CurDt into the label and the box and snapshots it in _TmpDt. The box gets the
    ''' two-digit era year plus MMdd. For example, 1989/1/8 gives era H, _JCal year 1 and "010108".
    ''' 2020/3/15 gives 令 with 2020 - 2018 = 2 and "020315". _DoWork is cleared for the duration and
    ''' set again in Finally.
    ''' </summary>
    Private Sub _SetVal()
        Try
            _DoWork = False
            ' Date's default value and any 1900 date count as empty.
            If _CurDt = Date.MinValue OrElse _CurDt.Year = 1900 Then
                ' Normalizing here means a MinValue input reads back as 1900/1/1, the same empty
                ' date the menu and _MakeDate use.
                _CurDt = DateValue("1900/1/1")
                _TmpDt = _CurDt
                _CurGen = ""
                _L_Gen.Text = ""
                _TB_Dt.Text = "000000"
            Else
                _CurGen = _GetGen(_CurDt)
                _TmpDt = _CurDt
                _L_Gen.Text = _CurGen
                _TB_Dt.Text = _GetNen(_CurDt).ToString("00") & _CurDt.ToString("MMdd")
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        Finally
            _DoWork = True
        End Try
    End Sub

    ''' <summary>
    ''' Applies _CurGen after an era change, and an empty era resets to the 1900/1/1 empty date. An
    ''' all-zero box jumps to day one of the chosen era, so S gives 1926/12/25 and "011225".
    ''' Otherwise the digits are formatted as 00/00/00 behind the era and parsed, and then _MakeDate
    ''' clamps them and re-derives the date.
    ''' </summary>
    Private Sub _SetGen()
        Try
            _DoWork = False
            _L_Gen.Text = _CurGen
            If _CurGen = "" Then
                _TB_Dt.Mask = "00/00/00"
                _CurDt = DateValue("1900/1/1")
                _TB_Dt.Text = "000000"
            Else
                _TB_Dt.Mask = "00/00/00"
                If CInt(_TB_Dt.Text) = 0 Then
                    ' Era codes not listed here leave _CurDt and the box unchanged.
                    Select Case _CurGen.ToUpper
                        Case "M", "明"
                            _CurDt = DateValue("1868/9/8")
                            _TB_Dt.Text = "010908"
                        Case "T", "大"
                            _CurDt = DateValue("1912/7/30")
                            _TB_Dt.Text = "010730"
                        Case "S", "昭"
                            _CurDt = DateValue("1926/12/25")
                            _TB_Dt.Text = "011225"
                        Case "H", "平"
                            _CurDt = DateValue("1989/1/8")
                            _TB_Dt.Text = "010108"
                        Case "R", "令"
                            _CurDt = DateValue("2019/5/1")
                            _TB_Dt.Text = "010501"
                    End Select
                Else
                    _CurDt = DateValue(_CurGen & " " & CInt(_TB_Dt.Text).ToString("00/00/00"))
                    _MakeDate()
                End If
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        Finally
            _DoWork = True
        End Try
    End Sub

    ''' <summary>
    ''' Restores the date that _SetVal saved in _TmpDt. It writes that date with an unpadded era
    ''' year and slashes, so 1989/1/8 becomes "1/01/08", unlike the padded YYMMDD that _SetVal
    ''' writes.
    ''' </summary>
    Private Sub _SetText()
        Try
            _DoWork = False
            _CurDt = _TmpDt
            _CurGen = _GetGen(_CurDt)
            _L_Gen.Text = _CurGen
            _TB_Dt.Text = _GetNen(_CurDt).ToString & _CurDt.ToString("/MM/dd")
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        Finally
            _DoWork = True
        End Try
    End Sub

    ''' <summary>
    ''' Returns the era code shown in the label: "" for any 1900 date and 令 from 2019/5/1 on.
    ''' Otherwise it returns the letter for JapaneseCalendar eras 1 to 4 (M, T, S, H). A date that
    ''' _JCal cannot map, such as one before its supported range, throws inside the Try and also
    ''' yields "".
    ''' </summary>
    Private Function _GetGen(ByVal _TDay As DateTime) As String
        Try
            Const Gen1 As String = "M" '//'元号名称（明治）
            Const Gen2 As String = "T" '//'元号名称（大正）
            Const Gen3 As String = "S" '//'元号名称（昭和）
            Const Gen4 As String = "H" '//'元号名称（平成）
            Const Gen5 As String = "R" '//令和
            Dim egen As String

            '//日付が下限値の場合””を返す
            If _TDay.Year = 1900 Then Return ""
            ' Dates from 2019/5/1 are decided here, before GetEra is consulted, and return the
            ' kanji rather than a letter. The mapping below covers only eras 1 to 4.
            If _TDay >= DateValue("2019/05/01") Then Return "令"
            '//戻り値に元号を設定する
            Dim iEra As Integer
            iEra = _JCal.GetEra(_TDay)
            Dim CODES() As String = {Gen1, Gen2, Gen3, Gen4, Gen5}
            If iEra >= 1 And iEra <= 4 Then
                egen = CODES(iEra - 1)
            Else
                egen = ""
            End If
            Return egen
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns the year within the era: 0 for 1900, and year - 2018 from 2019/5/1 (2019 is 1, 2024
    ''' is 6). Eras 1 to 4 use _JCal.GetYear (1926/12/25 is Showa 1), and any other date keeps its
    ''' Gregorian year. If _JCal throws, the catch falls through and the Integer default 0 is
    ''' returned.
    ''' </summary>
    Private Function _GetNen(ByVal _TDay As DateTime) As Integer
        Try
            '//日付が下限値の場合０を返す
            If _TDay.Year = 1900 Then Return 0
            If _TDay >= DateValue("2019/05/01") Then Return _TDay.Year - 2018
            Dim _Era As Integer
            _Era = _JCal.GetEra(_TDay)
            '//戻り値に、年数を設定
            Select Case _Era
                Case 1, 2, 3, 4 '平成、昭和、大正、明治の場合
                    Return _JCal.GetYear(_TDay)
                Case Else
                    Return _TDay.Year
            End Select
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Turns the box digits plus _CurGen into _CurDt. The six digits are split as YYMMDD, clamped
    ''' into the era's date range and written back. They are then rebuilt as a Japanese string such
    ''' as "昭和 64年1月7日" and parsed with DateValue. Only a string that IsDate accepts updates _CurDt
    ''' and the label and raises ValueChanged.
    ''' </summary>
    Private Sub _MakeDate()
        Try
            Dim _CurVal As Integer
            Dim _NenWk As Integer
            Dim _TukiWk As Integer
            Dim _HiWk As Integer
            Dim _StrDt As String = ""
            '//カレントが Nothing もしくは空であれば下限値を設定
            If _CurGen = "" Then
                ' With no era the date is emptied, and ValueChanged is raised without the digits
                ' being read.
                _CurDt = DateValue("1900/1/1")
                _TB_Dt.Text = "000000"
                _VCEvent()
                Exit Sub
            End If
            '//日付が空文字、数値以外、“0”、6桁以外ならば抜ける
            ' Mono's Text keeps the mask's "/" literals here, so they are dropped.
            Dim _Digits As String = _TB_Dt.Text.Replace("/", "")
            ' Anything other than six whole, non-zero digits leaves _CurDt as it is, so partial
            ' typing raises no event.
            If _Digits = "" OrElse Not IsNumeric(_Digits) OrElse CInt(_Digits) = 0 OrElse _Digits.Length <> 6 Then Exit Sub
            _CurVal = CInt(_Digits)
            ' For example, 640107 gives day 7, month Int(107 / 100) = 1 and year Int(64.0107) =
            ' 64.
            _HiWk = _CurVal Mod 100
            _TukiWk = Int((_CurVal Mod 10000) / 100)
            _NenWk = Int(_CurVal / 10000)
            ' A zero year, month or day skips the whole update. A month or day above its real
            ' range is not clamped here and is left for IsDate to reject.
            If _NenWk <> 0 AndAlso _TukiWk <> 0 AndAlso _HiWk <> 0 Then
                '//カレント元号、現在・和暦設定の検証
                Select Case _CurGen.ToUpper
                    Case "M", "明"
                        ' Each capped era holds its last year at its final day, and lifted eras
                        ' move year 1 up to the era's first day, comparing month and day as MMDD.
                        ' Showa 70/03/15 becomes year 64, and since 0315 > 0107 it then becomes
                        ' 64/01/07. Meiji year 1 gets no lift, and Heisei and Reiwa get no cap.
                        If _NenWk > 45 Then _NenWk = 45
                        If _NenWk = 45 AndAlso (_TukiWk > 7 OrElse _TukiWk * 100 + _HiWk > 729) Then _TukiWk = 7 : _HiWk = 29
                    Case "T", "大"
                        If _NenWk > 15 Then _NenWk = 15
                        If _NenWk = 15 AndAlso (_TukiWk * 100 + _HiWk > 1224) Then _TukiWk = 12 : _HiWk = 24
                        If _NenWk = 1 AndAlso (_TukiWk < 7 OrElse _TukiWk * 100 + _HiWk < 730) Then _TukiWk = 7 : _HiWk = 30
                    Case "S", "昭"
                        If _NenWk > 64 Then _NenWk = 64
                        If _NenWk = 64 AndAlso (_TukiWk * 100 + _HiWk > 107) Then _TukiWk = 1 : _HiWk = 7
                        If _NenWk = 1 AndAlso (_TukiWk < 12 OrElse _TukiWk * 100 + _HiWk < 1225) Then _TukiWk = 12 : _HiWk = 25
                    Case "H", "平"
                        If _NenWk = 1 AndAlso (_TukiWk * 100 + _HiWk < 108) Then _TukiWk = 1 : _HiWk = 8
                    Case "R", "令"
                        If _NenWk = 1 AndAlso (_TukiWk * 100 + _HiWk < 501) Then _TukiWk = 5 : _HiWk = 1
                    ' An unknown era code stops here, before the box is rewritten.
                    Case Else
                        Exit Sub
                End Select
                ' Writing the clamped digits back changes Text, which can raise TextChanged and
                ' rerun this method on digits that are already in range.
                _TB_Dt.Text = (_NenWk * 10000 + _TukiWk * 100 + _HiWk).ToString("000000")
                Select Case _CurGen.ToUpper
                    Case "M", "明"
                        _StrDt = "明治 " & _NenWk.ToString & "年" & _TukiWk.ToString & "月" & _HiWk.ToString & "日"
                    Case "T", "大"
                        _StrDt = "大正 " & _NenWk.ToString & "年" & _TukiWk.ToString & "月" & _HiWk.ToString & "日"
                    Case "S", "昭"
                        _StrDt = "昭和 " & _NenWk.ToString & "年" & _TukiWk.ToString & "月" & _HiWk.ToString & "日"
                    Case "H", "平"
                        _StrDt = "平成 " & _NenWk.ToString & "年" & _TukiWk.ToString & "月" & _HiWk.ToString & "日"
                    Case "R", "令"
                        _StrDt = "令和 " & _NenWk.ToString & "年" & _TukiWk.ToString & "月" & _HiWk.ToString & "日"
                End Select
                ' IsDate and DateValue parse with the current culture. A day the month lacks, such
                ' as 昭和 63年2月30日, fails here and leaves _CurDt and the label unchanged, with no
                ' event raised.
                If IsDate(_StrDt) Then
                    _CurDt = DateValue(_StrDt)
                    ' The label is recomputed from the parsed date. After a key press, the kanji
                    ' set there is replaced by _GetGen's code, which is a letter before Reiwa.
                    _L_Gen.Text = _GetGen(_CurDt)
                    _VCEvent()
                End If
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sizes the box to fit "00/00/00" in its bold font, measured on _G from the constructor. It
    ''' then places the box 2 pixels right of the label, centres it vertically, and fits the panel
    ''' and the control around both. With a 20-pixel label and a 16-pixel box, the box top sits at
    ''' the label top + 2.
    ''' </summary>
    Private Sub _Resz()
        Try
            _TB_Dt.Size = TextRenderer.MeasureText(_G, "00/00/00", _TB_Dt.Font)
            '//_L_Genのサイズは自動で変更する
            _TB_Dt.Left = _L_Gen.Width + 2
            _P_UI.Height = _L_Gen.Height + 3
            _TB_Dt.Top = _L_Gen.Top + (_L_Gen.Height - _TB_Dt.Height) / 2
            _P_UI.Width = _L_Gen.Width + _TB_Dt.Width + 2
            Me.Size = _P_UI.Size
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The date behind Value; 1900/1/1 is the empty date.
    ''' </summary>
    Private _CurDt As Date
    ''' <summary>
    ''' Snapshot written by _SetVal and restored by _SetText.
    ''' </summary>
    Private _TmpDt As Date
    Private _DoWork As Boolean = True
    ''' <summary>
    ''' Era code that drives _MakeDate: M, T, S, H or R, or the kanji 明, 大, 昭, 平 or 令. An empty code
    ''' means no date.
    ''' </summary>
    Private _CurGen As String = ""
    Private _JCal As New Globalization.JapaneseCalendar '令和対応
    ''' <summary>
    ''' Offscreen bitmap whose Graphics _G gives _Resz a surface for text measurement.
    ''' </summary>
    Private _WkBMP As Bitmap
    Private _G As Graphics

    ''' <summary>
    ''' Starts with the empty date shown and creates the measuring bitmap. _G must exist before
    ''' _Resz runs, and the Font setter is what triggers _Resz.
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Try
            _L_Gen.Text = ""
            _TB_Dt.Text = "000000"
            Me._WkBMP = New Bitmap(500, 100)
            Me._G = Graphics.FromImage(_WkBMP)
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Entering the control passes focus to the digit box with the caret at the first digit, so
    ''' typing starts with the era year.
    ''' </summary>
    Private Sub Me_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        Try
            _TB_Dt.Focus()
            _TB_Dt.SelectionStart = 0
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Letter keys pick the era by its kanji. Keys.M and the other letters match with or without
    ''' Shift, and each is marked as handled.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.M
                    e.Handled = True
                    ' The box digits are read again under the new era, so Value follows it.
                    _CurGen = "明"
                    _L_Gen.Text = _CurGen
                    _MakeDate()
                Case Keys.T
                    e.Handled = True
                    _CurGen = "大"
                    _L_Gen.Text = _CurGen
                    _MakeDate()
                Case Keys.S
                    e.Handled = True
                    _CurGen = "昭"
                    _L_Gen.Text = _CurGen
                    _MakeDate()
                Case Keys.H
                    e.Handled = True
                    _CurGen = "平"
                    _L_Gen.Text = _CurGen
                    _MakeDate()
                Case Keys.R
                    e.Handled = True
                    _CurGen = "令"
                    _L_Gen.Text = _CurGen
                    _MakeDate()
            End Select
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the same caret placement when the box itself is entered.
    ''' </summary>
    Private Sub _TB_Dt_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _TB_Dt.Enter
        Try
            _TB_Dt.Focus()
            _TB_Dt.SelectionStart = 0
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Every edit re-reads the digits. An all-zero box also clears the era first, so _MakeDate
    ''' takes its empty branch and raises ValueChanged for the 1900/1/1 date.
    ''' </summary>
    Private Sub _TB_Dt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _TB_Dt.TextChanged
        Try
            ' Mono's Text keeps the mask's "/" literals here, so they are dropped.
            Dim _Digits As String = _TB_Dt.Text.Replace("/", "")
            If _Digits = "" OrElse Not IsNumeric(_Digits) Then Exit Sub
            If _Digits = "000000" Then
                _L_Gen.Text = ""
                _CurGen = ""
            End If
            _MakeDate()
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Menu presets set _CurDt and render it through _SetVal. Because 1900/1/1 is the empty date,
    ''' this item clears the control.
    ''' </summary>
    Private Sub _MI_Null_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Null.Click
        Try
            _CurDt = DateValue("1900/1/1")
            _SetVal()
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub _MI_Today_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Today.Click
        Try
            _CurDt = Today()
            _SetVal()
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub _MI_Yesterday_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Yesterday.Click
        Try
            _CurDt = DateAdd(DateInterval.Day, -1, Today)
            _SetVal()
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub _MI_Tommorrow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Tommorrow.Click
        Try
            _CurDt = DateAdd(DateInterval.Day, 1, Today)
            _SetVal()
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' DateAdd by month keeps the day where it can and otherwise uses the month's last day, so from
    ''' Jan 31 this gives Feb 28 or 29.
    ''' </summary>
    Private Sub _MI_MonthAfter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_MonthAfter.Click
        Try
            _CurDt = DateAdd(DateInterval.Month, 1, Today)
            _SetVal()
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "EVENTS"
    ''' <summary>
    ''' Raised by _MakeDate when the typed digits yield a date or when the era is cleared.
    ''' </summary>
    Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Handlers run synchronously inside the Try, so an exception from a handler is written to
    ''' Debug and is not passed to the caller.
    ''' </summary>
    Public Sub _VCEvent()
        Try
            RaiseEvent ValueChanged(Me, New EventArgs)
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub
#End Region

End Class
