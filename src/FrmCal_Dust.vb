''' <summary>
''' Calibrates a dust sensor over USB against up to six reference concentrations, then turns the
''' results into segment coefficients for a straight or broken-line fit. Load builds one row of
''' controls per point. A row's start button runs MultiPoint_ManualSamplingProc, which polls
''' Get_Dust on each 500 ms tick until the sample time passes, then averages the readings into
''' Dust_Ave_ug and marks the point finished. BtnCal_Click needs every active point finished and the
''' references rising; it then fills DustCoefs and builds the on-screen result and FileSaveData
''' together. BtnFileSave writes that text and BtnSet sends DustCoefs to the device. The active
''' point count is CboDustType.SelectedIndex + 2, and all per-point arrays use indexes 1 to 6.
''' </summary>
Public Class FrmCal_Dust

#Region "プライベート領域宣言"
    ''' <summary>
    ''' Backing field for DefInstance; holds the one shared form, which is rebuilt once it is
    ''' Nothing or disposed.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As FrmCal_Dust
    ''' <summary>
    ''' True only while DefInstance is constructing a new form.
    ''' </summary>
    Private Shared m_InitializingDefInstance As Boolean

    ''' <summary>
    ''' CboDustType_SelectedIndexChanged does nothing until Load sets this, so filling the list in
    ''' Make_cboDustType_List does not save settings or change rows.
    ''' </summary>
    Private myFormLoadFlag As Boolean

    ''' <summary>
    ''' Set by clicking LblMeasureDustTitle; when True, a change of fit type leaves the
    ''' measured-value boxes of active rows editable, so averages can be typed in by hand.
    ''' </summary>
    Private Dust_EditEnable As Boolean
    ''' <summary>
    ''' Raw readings of the current sampling run, stored from index 1. BtnStartStop_Click resizes it
    ''' to SampleTime * 2 + 1 because the measure timer ticks every 500 ms, giving about two
    ''' readings a second: 30 s gives indexes 0 to 61.
    ''' </summary>
    Private myDust() As Single

    ''' <summary>
    ''' Seconds elapsed in the current run, counted by TmrSampleInterval_Tick and compared with
    ''' mySampleTime_Limit by the sampling loop.
    ''' </summary>
    Private mySampleTime As Integer
    Private mySampleTime_Limit As Integer
    Private mySampleTimeoutFlag As Boolean
    ''' <summary>
    ''' Sampling state: NONE idle, BUSY while the loop runs, STOP after a user stop, ERROR_STOP
    ''' after a communication failure, FINISH after a complete run.
    ''' </summary>
    Private mySampleStatus As EnumSampleStatus
    ''' <summary>
    ''' Per-point flag, index 1 to 6, saying the point has an average, from a run or typed in;
    ''' BtnCal_Click needs it for every active point.
    ''' </summary>
    Private mySampleFinishFlag(6) As Boolean

    ''' <summary>
    ''' Number of readings stored in myDust during the current run; the average divides by it.
    ''' </summary>
    Private myMeasureCount As Integer
    Private myMeasureCount_Limit As Integer
    ''' <summary>
    ''' Set on each 500 ms TmrMeasure tick and cleared by the sampling loop, which takes one reading
    ''' per set.
    ''' </summary>
    Private myMeasureFlag As Boolean
    ''' <summary>
    ''' Scratch array shared by the handlers that split a control name or a device reply.
    ''' </summary>
    Private splitdt() As String
    ''' <summary>
    ''' Reference per point as typed, in mg; Dust_Std_ug holds the same value times 1000 and
    ''' Dust_Ave_ug the measured average.
    ''' </summary>
    Private Dust_Std_mg(6) As Single
    Private Dust_Std_ug(6) As Single
    Private Dust_Ave_ug(6) As Single
    ''' <summary>
    ''' One segment per pair of neighbouring points, filled from index 1; the whole array goes to
    ''' Send_DustCoefs, so unused segments must hold zeros.
    ''' </summary>
    Private DustCoefs(5) As DustCoefs_t
    ''' <summary>
    ''' CSV text built line by line by FileSave_Header and FileSave_Add and written out by
    ''' FileResult_DataSave.
    ''' </summary>
    Private FileSaveData As String

    ''' <summary>
    ''' Control arrays created in Load with index 0 left empty. Each control's name ends in "_n",
    ''' and the handlers take the point number from the text after the underscore.
    ''' </summary>
    Private LblPointNo() As Label
    Private TxtStdDust() As TextBox
    Private LblStdDust() As Label
    Private TxtDust() As TextBox
    Private BtnStartStop() As Button
#End Region

    ''' <summary>
    ''' InitializeComponent builds the designer controls; the per-point rows are only added when the
    ''' form loads.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns the shared form and creates a new one whenever the stored one is missing or
    ''' disposed, so callers always get a usable instance.
    ''' </summary>
    Public Shared Property DefInstance() As FrmCal_Dust
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FrmCal_Dust()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal value As FrmCal_Dust)
            m_vb6FormDefInstance = value
        End Set
    End Property

#Region "フォームロード、キープレビュー、終了処理"
    '*********************************************************************************
    '粉塵校正画面ロード
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　フォームロード時の初期処理
    '補足説明
    ' 　システム変数使用せず
    '**********************************************************************************
    Private Sub FrmCal_Dust_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Builds the six point rows inside PnlSample, then restores the fit type, sample time and
        ' stored references from SetData.
        Dim Total As Integer
        Dim lblPointNo_Size As New System.Drawing.Size(47, 19)
        Dim lblDustStd_Size As New System.Drawing.Size(72, 19)
        Dim lblDustAve_Size As New System.Drawing.Size(60, 19)
        Dim PointTop As Integer
        Dim PointInterval As Integer
        Dim Index As Integer
        Dim ug As Integer

        ' The list must be filled before SelectedIndex is set further down.
        Make_cboDustType_List()

        myFormLoadFlag = True
        mySampleStatus = EnumSampleStatus.mcSAMPLE_NONE

        myFormLoadFlag = True
        Dust_EditEnable = False
        Clear_SampleFinishFlag()

        ' Sized 0 to 6 so that row n sits at index n; element 0 stays Nothing.
        ReDim LblPointNo(6)
        ReDim TxtStdDust(6)
        ReDim LblStdDust(6)
        ReDim TxtDust(6)
        ReDim BtnStartStop(6)

        PointTop = 0
        ' The row pitch equals the control height of 19, so rows stack without gaps: row 3 sits at
        ' y = 38.
        PointInterval = 19

        Me.SuspendLayout()
        ' Columns sit at x 0, 47, 119, 191 and 279: point number, reference in mg, reference in
        ' µg, measured value, start/stop button.
        For Index = 1 To 6
            LblPointNo(Index) = New Label
            With LblPointNo(Index)
                .Name = "lblPointNo_" + Index.ToString
                .Location = New System.Drawing.Point(0, PointTop + PointInterval * (Index - 1))
                .Size = lblPointNo_Size
                .BorderStyle = BorderStyle.Fixed3D
                .Text = Index.ToString
                .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            End With

            TxtStdDust(Index) = New TextBox
            With TxtStdDust(Index)
                .Location = New System.Drawing.Point(47, PointTop + PointInterval * (Index - 1))
                .Name = "TxtStdDust_" + Index.ToString
                .Size = lblDustStd_Size
                .BorderStyle = BorderStyle.Fixed3D
                ' Reference boxes take tab indexes 1 to 6 and measured boxes 7 to 12, so Tab runs
                ' down the reference column first.
                .TabIndex = Index
                .Text = ""
                .TextAlign = HorizontalAlignment.Right
            End With
            ' Validating parses and stores the reference, and Validated then rewrites both the box
            ' and the µg label in fixed formats.
            AddHandler TxtStdDust(Index).Validating, AddressOf Me.TxtStdDust_Validating
            AddHandler TxtStdDust(Index).Validated, AddressOf Me.TxtStdDust_Validated

            LblStdDust(Index) = New Label
            With LblStdDust(Index)
                .Location = New System.Drawing.Point(119, PointTop + PointInterval * (Index - 1))
                .Name = "LblStdDust_" + Index.ToString
                .Size = lblDustStd_Size
                .BorderStyle = BorderStyle.Fixed3D
                .Text = ""
                .TextAlign = ContentAlignment.MiddleRight
            End With

            TxtDust(Index) = New TextBox
            With TxtDust(Index)
                .Font = New Font("MS UI Gothic", 9.0!, FontStyle.Bold, GraphicsUnit.Point, CType(128, Byte))
                .Name = "TxtDust_" + Index.ToString
                .Location = New System.Drawing.Point(191, PointTop + PointInterval * (Index - 1))
                .Size = lblDustStd_Size
                .BorderStyle = BorderStyle.Fixed3D
                .TabIndex = Index + 6
                .MaxLength = 10
                .Text = ""
                .TextAlign = HorizontalAlignment.Right
            End With
            ' Measured boxes only get Validating, which stores a typed average and marks the point
            ' finished.
            AddHandler TxtDust(Index).Validating, AddressOf Me.TxtDust_Validating

            BtnStartStop(Index) = New Button
            With BtnStartStop(Index)
                .Name = "BtnStartStop_" + Index.ToString
                .Location = New System.Drawing.Point(279, PointTop + PointInterval * (Index - 1))
                .Size = lblDustAve_Size
                .Text = "＞開始"
                .TextAlign = ContentAlignment.MiddleCenter
            End With
            ' All six buttons share one handler, which finds its point from the button name.
            AddHandler BtnStartStop(Index).Click, AddressOf Me.BtnStartStop_Click

        Next
        ' The arrays are added whole; the empty element at index 0 adds nothing.
        PnlSample.Controls.AddRange(LblPointNo)
        PnlSample.Controls.AddRange(TxtStdDust)
        PnlSample.Controls.AddRange(LblStdDust)
        PnlSample.Controls.AddRange(TxtDust)
        PnlSample.Controls.AddRange(BtnStartStop)
        Me.ResumeLayout()

        ' Measured boxes start read-only; only a click on LblMeasureDustTitle lets the user type
        ' averages.
        For Index = 1 To 6
            TxtDust(Index).Text = ""
            TxtDust(Index).ReadOnly = True
        Next

        MyDispMessage(EnumMSGID.MSGID_NO_SAMPLE)

        ' myFormLoadFlag is already True, so this assignment runs
        ' CboDustType_SelectedIndexChanged, which enables the active rows, disables the rest and
        ' saves the type and references.
        CboDustType.SelectedIndex = SetData.DustType

        UdSampleTime.Value = SetData.Dust_SampleTime

        ' Only the active points show their stored reference, but all six are kept, as Calculate
        ' saves all six. The label shows it in µg, so 0.250 mg shows as 250.
        Total = CboDustType.SelectedIndex + 2
        For Index = 1 To Total
            TxtStdDust(Index).Text = SetData.StdDust_mg(Index).ToString("0.000")

            ' ug is an Integer, so the µg value is rounded to a whole number.
            ug = SetData.StdDust_mg(Index) * 1000.0!
            LblStdDust(Index).Text = ug.ToString("0")
            Dust_Std_mg(Index) = SetData.StdDust_mg(Index)
            Dust_Std_ug(Index) = ug
        Next
        ' Inactive rows show blank, yet the arrays still take the stored values.
        For Index = (Total + 1) To 6
            TxtStdDust(Index).Text = ""
            LblStdDust(Index).Text = ""
            Dust_Std_mg(Index) = SetData.StdDust_mg(Index)
            Dust_Std_ug(Index) = SetData.StdDust_mg(Index) * 1000.0!
        Next

    End Sub

    '*********************************************************************************
    '　メインフォームキープレビュー
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　なし
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub FrmCal_Dust_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus like Tab; with Shift held it moves backwards, because ProcessTabKey
        ' gets Not e.Shift as its forward flag.
        If e.KeyCode = Keys.Enter Then
            'EnterキーをTabキーに置き換える
            Me.ProcessTabKey(Not e.Shift)
            e.Handled = True
        End If
    End Sub
#End Region

#Region "サンプル取得"
    '*********************************************************************************
    '　基準粉塵値のバリデーション
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　なし
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub TxtStdDust_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Accepts a numeric reference in mg and keeps its µg copy; "0.25" stores 0.25 mg and 250
        ' µg.
        Dim txt As TextBox
        Dim Point As Integer

        txt = CType(sender, TextBox)

        ' A name such as "TxtStdDust_3" splits at the underscore into point 3.
        splitdt = txt.Name.Split("_")
        Point = CType(splitdt(1), Integer)

        If IsNumeric(txt.Text) Then
            Dust_Std_mg(Point) = CType(txt.Text, Single)

            Dust_Std_ug(Point) = Dust_Std_mg(Point) * 1000.0!
        ElseIf txt.Text = "" Then
        Else
            ' Any other text cancels validation, so focus stays in the box until it is fixed or
            ' cleared.
            e.Cancel = True
        End If
    End Sub

    '*********************************************************************************
    '　基準粉塵値のバリデーション完了
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　なし
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub TxtStdDust_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Runs after a passed validation and rewrites the row from the stored values, so a cleared
        ' box shows the previous reference again.
        Dim txt As TextBox
        Dim Point As Integer

        txt = CType(sender, TextBox)

        splitdt = txt.Name.Split("_")
        Point = CType(splitdt(1), Integer)

        TxtStdDust(Point).Text = Dust_Std_mg(Point).ToString("0.000")
        ' The label shows whole µg; 0.2504 mg shows as 250.
        LblStdDust(Point).Text = Dust_Std_ug(Point).ToString("0")
    End Sub

    '*********************************************************************************
    '　粉塵測定値のバリデーション
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　なし
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub TxtDust_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Handles a hand-typed average: a number stores it and marks the point finished, empty
        ' unmarks it, and anything else cancels validation.
        Dim txt As TextBox
        Dim Point As Integer

        txt = CType(sender, TextBox)

        splitdt = txt.Name.Split("_")
        Point = CType(splitdt(1), Integer)

        If IsNumeric(txt.Text) Then
            ' The conversion to Integer rounds to a whole µg value.
            Dust_Ave_ug(Point) = CType(txt.Text, Integer)
            mySampleFinishFlag(Point) = True
        Else
            mySampleFinishFlag(Point) = False
            If txt.Text <> "" Then
                e.Cancel = True
            End If
        End If
    End Sub

    ' 粉塵測定
    Private Sub LblMeasureDustTitle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblMeasureDustTitle.Click
        ' Opens the measured boxes of active rows for typing and locks those of inactive rows;
        ' Dust_EditEnable keeps this choice when the fit type changes later.
        Dim Index As Integer
        Dim Total As Integer

        Dust_EditEnable = True

        Total = CboDustType.SelectedIndex + 2


        For Index = 1 To Total
            TxtDust(Index).ReadOnly = False
            TxtDust(Index).TabStop = True
        Next

        For Index = (Total + 1) To 6
            TxtDust(Index).ReadOnly = True
            TxtDust(Index).TabStop = False
        Next
    End Sub

    '*********************************************************************************
    '折れ線タイプ変更時
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　なし
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub CboDustType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboDustType.SelectedIndexChanged
        ' Saves the new fit type and sets which rows take part: the first SelectedIndex + 2 rows
        ' are active.
        Dim i As Integer
        Dim Total As Integer

        If myFormLoadFlag = False Then
            Exit Sub
        End If

        SetData.DustType = CboDustType.SelectedIndex
        Reg_Save_DustType()

        Total = SetData.DustType + 2

        'パラメータ変更ﾎﾞﾀﾝ使用可能
        For i = 1 To Total
            LblPointNo(i).Enabled = True

            TxtStdDust(i).Enabled = True
            TxtStdDust(i).TabStop = True
            If Dust_EditEnable = True Then
                TxtDust(i).ReadOnly = False
                TxtDust(i).TabStop = True
            Else
                TxtDust(i).ReadOnly = True
                TxtDust(i).TabStop = False
            End If

            BtnStartStop(i).Enabled = True
        Next

        'パラメータ変更ﾎﾞﾀﾝ使用制限
        For i = Total + 1 To 6
            LblPointNo(i).BackColor = SystemColors.Control
            LblPointNo(i).Enabled = False

            TxtStdDust(i).Enabled = False
            TxtDust(i).ReadOnly = True
            TxtDust(i).TabStop = False

            BtnStartStop(i).Enabled = False

            mySampleFinishFlag(i) = False
            TxtDust(i).Text = ""

        Next

        ' Saves the references again after the fit type changes.
        Reg_Save_StdDust()
    End Sub

    '*********************************************************************************
    '測定時間変更時
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　なし
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub UdSampleTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UdSampleTime.ValueChanged

    End Sub

    '*********************************************************************************
    '測定時間のバリデーション完了
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　なし
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub UdSampleTime_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles UdSampleTime.Validated
        ' The sample time is saved only once the control passes validation, not on every step of
        ' the spinner.
        SetData.Dust_SampleTime = UdSampleTime.Value
        Reg_Save_DustSampleTime()
    End Sub

    'サンプリング開始停止ボタンクリック
    Private Sub BtnStartStop_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' One button per point both starts and stops a run; the current mySampleStatus decides
        ' which.
        Dim btn As Button
        Dim Point As Integer
        Dim n As Integer

        btn = CType(sender, Button)

        splitdt = btn.Name.Split("_")
        Point = CType(splitdt(1), Integer)

        Select Case mySampleStatus
            Case EnumSampleStatus.mcSAMPLE_NONE
                ' A point that already has a result is only sampled again after the user confirms.
                If mySampleFinishFlag(Point) = True Then
                    n = DispMessage_Query_ReSampling()
                    If n = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
                mySampleFinishFlag(Point) = False
                LblPointNo(Point).BackColor = SystemColors.Control

                ' Room for two readings per second of sample time plus one, matching the 500 ms
                ' measure tick.
                myMeasureCount_Limit = SetData.Dust_SampleTime * 2 + 1

                ReDim myDust(myMeasureCount_Limit)
                mySampleTime_Limit = SetData.Dust_SampleTime
                ' The sampling run blocks here but pumps messages, so a second click on this
                ' button arrives while the status is BUSY and takes the stop branch below.
                If MultiPoint_ManualSamplingProc(Point) = True Then
                    ' On True the status is STOP or FINISH; a communication failure returns False
                    ' and only shows the error message from inside the run.
                    Select Case mySampleStatus
                        Case EnumSampleStatus.mcSAMPLE_STOP
                            LblMessage.Text = "サンプリングを中止しました。"
                            TxtStdDust(Point).Focus()
                            mySampleFinishFlag(Point) = False
                        Case EnumSampleStatus.mcSAMPLE_FINISH
                            TxtStdDust(Point).Focus()
                            LblMessage.Text = "ポイント" + Point.ToString + "のサンプリングが終了しました。"
                            LblPointNo(Point).BackColor = Color.LightGreen
                            mySampleFinishFlag(Point) = True
                    End Select
                End If
                ' Back to idle so the next click starts a new run.
                mySampleStatus = EnumSampleStatus.mcSAMPLE_NONE

            Case EnumSampleStatus.mcSAMPLE_BUSY
                ' Only sets the stop status; the running loop sees it when its current pass ends.
                MultiPoint_SamplingStop()

            Case Else
                ' Any other status is reset to idle and this click starts nothing.
                mySampleStatus = EnumSampleStatus.mcSAMPLE_NONE
        End Select
    End Sub

    '新規サンプルボタンクリック
    Private Sub BtnNewSample_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnNewSample.Click
        Dim n As MsgBoxResult
        Dim Index As Integer

        ' After confirmation, every point loses its result, colour and measured text, and all must
        ' be sampled again.
        n = DispMessage_Query_NewSampling()
        If n = MsgBoxResult.Yes Then
            Clear_SampleFinishFlag()
            For Index = 1 To 6
                LblPointNo(Index).BackColor = SystemColors.Control
                TxtDust(Index).Text = ""
            Next


            MyDispMessage(EnumMSGID.MSGID_NO_SAMPLE)
        End If
    End Sub
#End Region

#Region "レベル校正"
    '*********************************************************************************
    ' 補正係数計算ボタン押下時
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　なし
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub BtnCal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCal.Click
        ' Checks the samples, saves the references, then computes one slope, intercept and
        ' breakpoint per segment and writes them to the result box and the CSV text.
        Dim Dust_Std_Prev As Integer
        Dim Dust_Ave_Diff As Integer
        Dim Total As Integer
        Dim Point As Integer

        Dim s As String
        Total = CboDustType.SelectedIndex + 2

        ' Every active point must have a result before the fit can be computed.
        If Check_TotalSampleFinish(Total) = False Then
            DispMessage_Error_NoSamplePoint()

            MyDispMessage(EnumMSGID.MSGID_NO_FINISH_POINT)
            Exit Sub
        End If

        ' Re-reads references from the µg labels and averages from the measured boxes, so hand
        ' edits count; text that is not numeric counts as 0.
        For Point = 1 To Total
            If IsNumeric(LblStdDust(Point).Text) Then
                Dust_Std_ug(Point) = CDbl(LblStdDust(Point).Text)
            Else
                Dust_Std_ug(Point) = 0.0!
            End If

            If IsNumeric(TxtDust(Point).Text) Then
                Dust_Ave_ug(Point) = CType(TxtDust(Point).Text, Integer)
            Else
                Dust_Ave_ug(Point) = 0.0!
            End If
        Next

        ' References must rise strictly from point to point: 0, 250, 500 pass, while 0, 500, 500
        ' stops at point 3 with an error. Dust_Std_Prev is an Integer, so the comparison uses
        ' whole µg.
        Dust_Std_Prev = CSng(LblStdDust(1).Text)
        For Point = 2 To Total
            If Dust_Std_Prev < Dust_Std_ug(Point) Then
                Dust_Std_Prev = Dust_Std_ug(Point)
            Else
                DispMessage_Error_MultiPoint_StdDust_Setting()
                Exit Sub
            End If
        Next

        ' All six references are saved, inactive ones included.
        For Point = 1 To 6
            SetData.StdDust_mg(Point) = Dust_Std_mg(Point)
        Next
        Reg_Save_StdDust()

        CalResult_Header()
        FileSave_Header()
        FileSave_Add("測定データ")
        FileSave_Add("基準粉塵[mg/㎥],粉塵測定値[mg/㎥]")
        ' One CSV row per active point: reference and average in whole µg.
        For Point = 1 To Total
            s = Dust_Std_ug(Point).ToString("0")
            s = s & "," & Dust_Ave_ug(Point).ToString("0")
            FileSave_Add(s)
        Next
        FileSave_Add("")

        ' Clears every segment so segments past Total - 1 are sent as zeros.
        For Point = 1 To 5
            DustCoefs(Point).a = 0.0!
            DustCoefs(Point).b = 0.0!
            DustCoefs(Point).Dust = 0
        Next

        ' Segment Point joins point Point to point Point + 1, so three points give segments 1 and
        ' 2.
        For Point = 1 To Total - 1
            ' Dust_Ave_Diff is an Integer, so the difference of the two averages is rounded to a
            ' whole number before dividing.
            Dust_Ave_Diff = Dust_Ave_ug(Point + 1) - Dust_Ave_ug(Point)

            ' Equal averages would divide by zero; that segment is skipped and stays all zero.
            If Dust_Ave_Diff = 0 Then Continue For

            ' The last segment's breakpoint is fixed at 1000, the others use the upper point's
            ' average: averages 20, 270 and 900 give D1 = 270 and D2 = 1000.
            If Point = Total - 1 Then
                DustCoefs(Point).Dust = 1000
            Else
                DustCoefs(Point).Dust = Dust_Ave_ug(Point + 1)
            End If
            ' Slope of this segment in reference units per measured unit. With references 0 and
            ' 500 and averages 20 and 270, Dust_Ave_Diff is 250 and a is 500 / 250 = 2.
            DustCoefs(Point).a = (Dust_Std_ug(Point + 1) - Dust_Std_ug(Point)) / Dust_Ave_Diff
            ' Intercept chosen so the line passes through the lower point: with a = 2, reference 0
            ' and average 20, b = -40, and an average of 270 maps to 2 * 270 - 40 = 500.
            DustCoefs(Point).b = Dust_Std_ug(Point) - DustCoefs(Point).a * Dust_Ave_ug(Point)

        Next

        CalResult_Add("粉塵係数")
        FileSave_Add("粉塵係数")
        ' Writes aN, bN and DN for each segment to both the screen and the CSV text.
        For Point = 1 To (Total - 1)
            s = "a" & Point.ToString & "," & DustCoefs(Point).a.ToString
            CalResult_Add(s)
            FileSave_Add(s)


            s = "b" & Point.ToString & "," & DustCoefs(Point).b.ToString
            CalResult_Add(s)
            FileSave_Add(s)

            s = "D" & Point.ToString & "," & DustCoefs(Point).Dust.ToString & "μg/㎥"
            CalResult_Add(s)
            FileSave_Add(s)
        Next
        CalResult_Add("")
        FileSave_Add("")

        MyDispMessage(EnumMSGID.MSGID_FINISH_CAL_COEFS)

        ' Saving, sending and OK become available once coefficients exist; Button_Enable does not
        ' turn these three back on after a later run.
        BtnFileSave.Enabled = True
        BtnSet.Enabled = True
        BtnOK.Enabled = True
    End Sub

    ' ファイル保存ボタン押下時
    Private Sub BtnFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFileSave.Click
        Dim FileName As String
        Dim n As Integer

        ' The default name is "Dust_" plus the current time to the second, with extension .csv.
        FileName = "Dust_" + Now.ToString("yyyyMMddHHmmss") + ".csv"
        n = FileResult_DataSave(FileName)
        ' Result codes of FileResult_DataSave: 0 written, 1 write failed, 9 dialog cancelled.
        Select Case n
            Case 0
                DispMessage_Finish_FileSave()
            Case 1
                DispMessage_Error_FileSave()
            Case 9
                DispMessage_Cancel_FileSave()
        End Select
    End Sub

    '設定ボタン押下時
    Private Sub BtnSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSet.Click
        ' The send below pumps messages while it waits, so the groups and the close buttons are
        ' locked to keep the user from starting anything else.
        GrpSample.Enabled = False
        GrpCoefs.Enabled = False
        GrpInfo.Enabled = False
        BtnOK.Enabled = False
        BtnCancel.Enabled = False

        Set_DustCoefs()

        GrpSample.Enabled = True
        GrpCoefs.Enabled = True
        GrpInfo.Enabled = True
        BtnOK.Enabled = True
        BtnCancel.Enabled = True
    End Sub

    'OKボタン押下時
    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        ' Closes without asking; only BtnCancel asks first.
        MyBase.Dispose()
    End Sub

    'キャンセルボタン押下時
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Dim i As Integer

        i = DispMessage_Query_CalcDust_Cancel()

        If i = MsgBoxResult.Yes Then
            MyBase.Dispose()
        End If
    End Sub
#End Region

#Region "粉塵測定"
    ''' <summary>
    ''' Asks the device for one reading and parses it into dust; dust is left unchanged when no
    ''' reply text arrives. The returned code is the one from receiving the reply.
    ''' </summary>
    Private Function Get_Dust(ByRef dust As Integer) As EnumCOMM_RESPONSE
        Dim ret1 As EnumCOMM_RESPONSE
        Dim value As String
        Dim TimeOut As Integer
        Dim cmd_Check As Integer

        'データ要求コマンド送信
        ret1 = Send_RMD()
        If ret1 = EnumCOMM_RESPONSE.COMM_RES_OK Then
            'データ要求成功

            'データ受信
            value = ""
            TimeOut = 500
            ' Waits for the reply with a timeout of 500 in the units of GetReceiveData.
            ret1 = GetReceiveData(value, TimeOut)
            If value <> "" Then
                splitdt = value.Split(",")
                cmd_Check = CType(splitdt(0).Substring(1, 1), Integer)

                ' The reading is the first four characters of the reply's second comma field, read
                ' as an integer, so a field starting "0123" gives 123.
                dust = CType(splitdt(1).Substring(0, 4), Integer)
            End If
        End If

        Return ret1


    End Function

#End Region

#Region "粉塵測定 流量 切り替え"
    '*********************************************************************************
    '比例係数設定
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　なし
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub Set_DustCoefs()
        ' Opens the USB adapter, sends DustCoefs with the current fit type and shows whether the
        ' device accepted them.
        Dim rtn As Integer
        Dim res As EnumCOMM_RESPONSE

        'USBデバイスの検索
        If Usb_GetDeviceCount() = 0 Then
            DispMessage_Error_UsbDeviceNone()
        Else
            'オープン
            If Usb_DeviceOpen(UsbModule.enumUSB_OPENTYPE.USB_OPEN_DESCRIPTION, "COMM-01") <> 0 Then
                Exit Sub
            End If

            'USBデバイス設定
            If Usb_SetConfig(UsbModule.enumUSB_CONFIG_BAUDRATE.BAUD_38400, UsbModule.enumUSB_CONFIG_PARITY.PARITY_NONE, UsbModule.enumUSB_CONFIG_DATA_BITS.DATA_8, UsbModule.enumUSB_CONFIG_STOP_BITS.STOP_1) = 0 Then
                RetryCount = 0
                ' Result for DispMessage_Finish_DustCoefsSet: 1 accepted, 0 failed; it stays -1 if
                ' the device answers with some other code.
                rtn = -1

                '係数出力コマンド 送信～受信要求～データ受信
                Do
                    ' Keeps the UI painting while the send waits on the device.
                    Application.DoEvents()
                    res = Send_DustCoefs(SetData.DustType, DustCoefs)
                    Select Case res
                        Case EnumCOMM_RESPONSE.COMM_RES_OK
                            rtn = 1

                        ' An EEPROM write error ends the loop at once with a failure.
                        Case EnumCOMM_RESPONSE.COMM_RES_ERROR_EEPROM
                            rtn = 0
                            MyDispMessage(EnumMSGID.MSGID_ERROR_DUST_COEFS) 'EEPROM書き込みエラー

                        ' Only a timeout repeats the send, and the loop gives up after the third
                        ' one.
                        Case EnumCOMM_RESPONSE.COMM_RES_TIMEOUT
                            RetryCount = RetryCount + 1
                            'ﾀｲﾑｱｳﾄの場合はコマンドを再送する（3回まで）
                            If RetryCount >= 3 Then
                                Exit Do
                            End If
                    End Select
                Loop Until res <> EnumCOMM_RESPONSE.COMM_RES_TIMEOUT

                ' The loop left after three timeouts, so the result is forced to failure.
                If res = EnumCOMM_RESPONSE.COMM_RES_TIMEOUT Then
                    rtn = 0
                End If
                DispMessage_Finish_DustCoefsSet(rtn)

                If rtn = 1 Then
                    MyDispMessage(EnumMSGID.MSGID_FINISH_DUST_COEFS)
                Else
                    MyDispMessage(EnumMSGID.MSGID_ERROR_DUST_COEFS)
                End If
            End If
        End If

        'USBデバイスクローズ
        Usb_DeviceClose()

    End Sub

#End Region

#Region "コマンド送信"
    '*********************************************************************************
    '粉塵補正係数コマンド送信
    '
    '引数 
    '   U8 type 
    ' 　Double coefs
    '戻り値
    ' 　EnumCOMM_RESPONSE
    '機能説明
    ' 　粉塵補正係数コマンド送信
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Function Send_DustCoefs(ByVal type As Integer, ByVal coefs() As DustCoefs_t) As EnumCOMM_RESPONSE
        ' Sends the coefficients and turns the device's reply into the returned response.
        Dim rtn As EnumCOMM_RESPONSE
        Dim value As String
        Dim TimeOut As Integer

        'データ設定コマンド送信
        rtn = Send_WDC(type, coefs)
        If rtn = EnumCOMM_RESPONSE.COMM_RES_OK Then
            'データ設定コマンド応答成功

            'データ読み取り
            value = ""
            ' Waits for the reply with a timeout of 1000 in the units of GetReceiveData.
            TimeOut = 1000
            rtn = GetReceiveData(value, TimeOut)
            If rtn = EnumCOMM_RESPONSE.COMM_RES_OK Then
                If value <> "" Then
                    ' The second character of the reply is a digit that is returned directly as
                    ' the EnumCOMM_RESPONSE value.
                    rtn = CInt(value.Substring(1, 1))
                End If
            End If

        End If

        Return rtn
    End Function
#End Region

#Region "粉塵測定タイマー"
    '*********************************************************************************
    '粉塵測定用　タイマースタート
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　粉塵測定用　タイマー処理開始
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub Start_MeasureTimer()

        ' Disabling before setting the interval restarts the 500 ms countdown from zero when the
        ' timer is already running.
        With TmrMeasure
            .Enabled = False
            .Interval = 500
            .Enabled = True
        End With

    End Sub

    '*********************************************************************************
    '粉塵測定用　タイマーストップ
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　粉塵測定用　タイマー処理停止
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub Stop_MeasureTimer()
        ' Stopped after each run so no stray tick sets myMeasureFlag before the next one starts.
        TmrMeasure.Enabled = False
    End Sub

    '*********************************************************************************
    '粉塵測定用　タイマーイベントルーチン
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　粉塵測定用　タイマーイベントの処理
    '　　測定フラグをTrueにする
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub TmrMeasure_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrMeasure.Tick
        ' Only raises a flag; the reading is taken by the sampling loop, which keeps device I/O
        ' out of the tick handler.
        myMeasureFlag = True
    End Sub
#End Region

#Region "サンプルタイマー"
    '*********************************************************************************
    'サンプル用　タイマースタート
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　サンプリング用　タイマー処理開始
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub Start_SampleTimer()

        ' Ticks once a second; each tick adds one to mySampleTime.
        With TmrSampleInterval
            .Enabled = False
            .Interval = 1000
            .Enabled = True
        End With
    End Sub

    '*********************************************************************************
    'サンプル用　タイマーストップ
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　サンプリング用　タイマー処理停止
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub Stop_SampleTimer()
        ' Stopped with TmrMeasure when a run ends.
        TmrSampleInterval.Enabled = False
    End Sub

    '*********************************************************************************
    '粉塵サンプリング用　タイマーイベントルーチン
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　粉塵サンプリング用　タイマーイベントの処理
    '　　1秒カウントアップ
    '
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub TmrSampleInterval_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrSampleInterval.Tick
        ' The flag is set only when the count equals the limit exactly; the sampling loop ends on
        ' mySampleTime >= mySampleTime_Limit instead.
        mySampleTime += 1
        If mySampleTime = mySampleTime_Limit Then
            mySampleTimeoutFlag = True
        End If
    End Sub
#End Region

#Region "画面制御"
    '*********************************************************************************
    'ポイントボタンを一括使用禁止
    '
    '引数 
    '   Byte Index: インデックス
    '戻り値
    ' 　なし
    '機能説明
    ' 　ポイントボタン使用禁止
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub StartButton_AllDisable(ByVal index As Integer)
        ' Disables every point button except the running one, which stays clickable as the stop
        ' button.
        Dim Point As Integer

        For Point = 1 To 6
            If (Point <> index) Then
                BtnStartStop(Point).Enabled = False
            End If
        Next
    End Sub

    '*********************************************************************************
    'ポイントボタンを一括使用可能
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　ポイントボタン使用可能
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub StartButton_Enable()
        ' Puts the point buttons back after a run: enabled for the active points, disabled for the
        ' rest.
        Dim Point As Integer
        Dim Total As Integer

        Total = CboDustType.SelectedIndex + 2

        For Point = 1 To Total
            BtnStartStop(Point).Enabled = True
        Next
        For Point = (Total + 1) To 6
            BtnStartStop(Point).Enabled = False
        Next

    End Sub

    '*********************************************************************************
    'ボタンを一括使用禁止
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　ボタン使用禁止
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub Button_Disable()
        ' Locks the settings, results and close buttons during a run.
        GrpSampleSet.Enabled = False
        GrpCoefs.Enabled = False
        BtnNewSample.Enabled = False
        BtnFileSave.Enabled = False
        BtnSet.Enabled = False
        BtnOK.Enabled = False
        BtnCancel.Enabled = False
    End Sub

    '*********************************************************************************
    'ボタンを一括使用可能
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　ボタン使用可能
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub Button_Enable()
        ' Turns back on only what Button_Disable locked, except file save, set and OK, which stay
        ' off until BtnCal_Click runs again.
        GrpSampleSet.Enabled = True
        GrpCoefs.Enabled = True
        BtnNewSample.Enabled = True
        BtnCancel.Enabled = True
    End Sub
#End Region

    ''' <summary>
    ''' Marks all six points as not sampled.
    ''' </summary>
    Private Sub Clear_SampleFinishFlag()
        Dim Point As Integer

        For Point = 1 To 6
            mySampleFinishFlag(Point) = False
        Next
    End Sub

    ''' <summary>
    ''' True only if points 1 to cnt all have a result; cnt of 0 returns True.
    ''' </summary>
    Private Function Check_TotalSampleFinish(ByVal cnt As Integer) As Boolean
        Dim Point As Short

        Check_TotalSampleFinish = True
        For Point = 1 To cnt
            If mySampleFinishFlag(Point) = False Then
                Check_TotalSampleFinish = False
                Exit Function
            End If
        Next
    End Function

    '*********************************************************************************
    'コンボボックスの項目作成
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　コンボボックスに項目を設定
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub Make_cboDustType_List()
        ' The item order matters: index n means n breakpoints and n + 2 points, so "直線" (index 0)
        ' uses two points and the last item uses six.
        With CboDustType
            .Items.Clear()
            .Items.Add("直線")
            .Items.Add("1点折れ線")
            .Items.Add("2点折れ線")
            .Items.Add("3点折れ線")
            .Items.Add("4点折れ線")
        End With

    End Sub

    ''' <summary>
    ''' The bar counts seconds of the run, from 0 up to the set sample time.
    ''' </summary>
    Private Sub Set_Prgbar()
        With PrgSampleTime
            .Enabled = True
            .Maximum = SetData.Dust_SampleTime
            .Minimum = 0
            .Value = 0
        End With
    End Sub
    ''' <summary>
    ''' Clears and greys the bar once the run ends.
    ''' </summary>
    Private Sub Reset_PrgBar()
        With PrgSampleTime
            .Value = 0
            .Enabled = False
        End With
    End Sub

    ''' <summary>
    ''' Clamps to Maximum because the elapsed count can reach or pass the limit, and a ProgressBar
    ''' throws if Value goes above Maximum.
    ''' </summary>
    Private Sub Disp_PrgBar(ByVal value As Integer)
        'プログレスバー表示処理
        With PrgSampleTime
            If value > .Maximum Then
                value = .Maximum
            End If
            .Value = value
        End With
    End Sub

    ''' <summary>
    ''' Samples one point: opens the adapter, takes one reading per 500 ms tick until the sample
    ''' time passes, then averages the readings. Returns False if the adapter cannot be opened or a
    ''' reading fails.
    ''' </summary>
    Private Function MultiPoint_ManualSamplingProc(ByVal Index As Integer) As Boolean
        Dim Flag As Boolean
        Dim cnt As Integer
        Dim rtn_Dust As EnumCOMM_RESPONSE
        Dim Dust As Integer
        Dim sum As Single

        Flag = True

        '初期設定
        TxtDust(Index).Text = ""
        Set_Prgbar()
        StartButton_AllDisable(Index)
        Button_Disable()

        BtnStartStop(Index).Text = "■停止"
        ' Moves focus off the measured box so its Validating does not fire on the changing text.
        TxtStdDust(Index).Focus()

        'USBデバイスの検索
        If Usb_GetDeviceCount() = 0 Then
            DispMessage_Error_UsbDeviceNone()
            Flag = False
        ElseIf Usb_DeviceOpen(UsbModule.enumUSB_OPENTYPE.USB_OPEN_DESCRIPTION, "COMM-01") <> 0 Then
            'オープン失敗
            Flag = False
        ElseIf Usb_SetConfig(UsbModule.enumUSB_CONFIG_BAUDRATE.BAUD_38400, UsbModule.enumUSB_CONFIG_PARITY.PARITY_NONE, UsbModule.enumUSB_CONFIG_DATA_BITS.DATA_8, UsbModule.enumUSB_CONFIG_STOP_BITS.STOP_1) <> 0 Then
            'USBデバイス設定失敗
            Flag = False
        Else
            ' BUSY lets BtnStartStop_Click send a stop request instead of starting another run.
            mySampleStatus = EnumSampleStatus.mcSAMPLE_BUSY

            MyDispMessage(EnumMSGID.MSGID_EXEC_SAMPLE) 'サンプリング中
            ' Counters and flags are reset before the timers start, so the first tick begins a
            ' fresh run.
            myMeasureCount = 0
            mySampleTime = 0
            myMeasureFlag = False


            mySampleTimeoutFlag = False
            Start_MeasureTimer()
            Start_SampleTimer()

            Do
                ' Waits for the next 500 ms tick while still processing messages, so timer ticks
                ' and a stop click are handled.
                Do Until myMeasureFlag = True
                    Application.DoEvents()
                Loop
                myMeasureFlag = False

                RetryCount = 0
                ' Retries a reading after a timeout, up to three tries; any other failed response
                ' ends the run at once with ERROR_STOP.
                Do
                    Application.DoEvents()

                    rtn_Dust = Get_Dust(Dust) 'データ取得
                    If rtn_Dust = EnumCOMM_RESPONSE.COMM_RES_OK Then
                        myMeasureCount += 1
                        ' Readings are stored from index 1 to match the averaging loop below.
                        myDust(myMeasureCount) = Dust
                        TxtDust(Index).Text = myDust(myMeasureCount).ToString("0")
                        'OK
                    ElseIf rtn_Dust = EnumCOMM_RESPONSE.COMM_RES_TIMEOUT Then
                        'タイムアウトの場合はコマンドを再送する（3回まで）
                        RetryCount = RetryCount + 1
                        If RetryCount >= 3 Then
                            Exit Do
                        End If
                    Else
                        mySampleStatus = EnumSampleStatus.mcSAMPLE_ERROR_STOP
                        Exit Do
                    End If
                Loop Until rtn_Dust = EnumCOMM_RESPONSE.COMM_RES_OK

                ' The progress bar shows elapsed seconds, not the reading count.
                Disp_PrgBar(mySampleTime)

                If rtn_Dust <> EnumCOMM_RESPONSE.COMM_RES_OK Then
                    '通信エラー
                    mySampleStatus = EnumSampleStatus.mcSAMPLE_ERROR_STOP
                End If
                ' The time check comes after the error check, so reaching the limit on this pass
                ' ends the run through the averaging branch.
                If mySampleTime >= mySampleTime_Limit Then
                    mySampleStatus = EnumSampleStatus.mcSAMPLE_NONE
                End If

            Loop Until mySampleStatus <> EnumSampleStatus.mcSAMPLE_BUSY

            Stop_MeasureTimer()
            Stop_SampleTimer()

            ' A stop keeps Flag True but takes no average; an error colours the point red; a
            ' completed run averages the readings.
            Select Case mySampleStatus
                Case EnumSampleStatus.mcSAMPLE_STOP
                    DispMessage_Stop_Sample()
                    MyDispMessage(EnumMSGID.MSGID_STOP_SAMPLE)

                Case EnumSampleStatus.mcSAMPLE_ERROR_STOP
                    LblPointNo(Index).BackColor = Color.Red
                    Flag = False
                    RetryCount = 0

                Case Else
                    mySampleFinishFlag(Index) = True
                    LblPointNo(Index).BackColor = Color.LightGreen
                    sum = 0.0!
                    For cnt = 1 To myMeasureCount
                        sum = sum + myDust(cnt)
                    Next
                    ' The average keeps its fraction in Dust_Ave_ug, while the box shows it
                    ' rounded: readings 100, 104 and 97 average 100.33 and show as 100.
                    Dust_Ave_ug(Index) = sum / myMeasureCount
                    TxtDust(Index).Text = Dust_Ave_ug(Index).ToString("0")
                    mySampleStatus = EnumSampleStatus.mcSAMPLE_FINISH
                    MyDispMessage(EnumMSGID.MSGID_FINISH_SAMPLE) 'サンプル終了
            End Select
        End If

        ' Covers both a missing or unconfigured adapter and a failed reading.
        If Flag = False Then
            '通信エラー
            MyDispMessage(EnumMSGID.MSGID_ERROR_COMM)
        End If

        ' The UI is restored and the adapter closed whatever the outcome, before returning.
        Reset_PrgBar()
        StartButton_Enable()
        Button_Enable()
        BtnStartStop(Index).Text = "＞開始"

        'USBデバイスクローズ
        Usb_DeviceClose()
        Return Flag
    End Function

    '*********************************************************************************
    'サンプル中止指示
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　粉塵サンプリング用　中止フラグ設定
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub MultiPoint_SamplingStop()
        ' Only changes the status; the sampling loop sees it when its current pass ends, so at
        ' most one more reading is taken.
        mySampleStatus = EnumSampleStatus.mcSAMPLE_STOP
    End Sub

    ''' <summary>
    ''' Sets the main and sample message labels for a message id; the coefficient messages clear the
    ''' sample label.
    ''' </summary>
    Private Sub MyDispMessage(ByVal MsgId As EnumMSGID)
        Select Case MsgId
            Case EnumMSGID.MSGID_BLANK
                LblMessage.Text = ""
                LblSampleMessage.Text = ""

            Case EnumMSGID.MSGID_NO_SAMPLE
                LblMessage.Text = "未サンプリング"
                LblSampleMessage.Text = "未サンプリング"

            Case EnumMSGID.MSGID_NO_FINISH_POINT
                LblMessage.Text = "未測定のポイントあり"
                LblSampleMessage.Text = "未測定のポイントあり"

            Case EnumMSGID.MSGID_EXEC_SAMPLE
                LblMessage.Text = "サンプリング中"
                LblSampleMessage.Text = "サンプリング中"

            Case EnumMSGID.MSGID_FINISH_SAMPLE
                LblMessage.Text = "サンプリング終了"
                LblSampleMessage.Text = "サンプリング終了"

            Case EnumMSGID.MSGID_FINISH_CAL_COEFS
                LblMessage.Text = "係数計算完了"
                LblSampleMessage.Text = ""
            Case EnumMSGID.MSGID_FINISH_DUST_COEFS
                LblMessage.Text = "温度補正係数設定完了"
                LblSampleMessage.Text = ""
            Case EnumMSGID.MSGID_ERROR_COMM
                LblMessage.Text = "通信エラー"
                LblSampleMessage.Text = "通信エラー"

            Case EnumMSGID.MSGID_ERROR_DUST_COEFS '粉塵補正係数
                LblMessage.Text = "粉塵補正係数設定エラー"
                LblSampleMessage.Text = ""

            Case EnumMSGID.MSGID_STOP_SAMPLE

        End Select
    End Sub

#Region "作業者名設定"
    '*********************************************************************************
    '作業者名　キー制御
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　作業者名を記入後Enterキー押下時の処理
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub CboOperatorName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CboOperatorName.KeyDown
        ' Enter adds the typed operator to the list, as leaving the box does.
        If e.KeyCode = Keys.Return Then
            '作業者名を追加
            OperatorName_Add(CboOperatorName.Text)
        End If
    End Sub

    '*********************************************************************************
    '作業者名　バリデーション
    '
    '引数 
    '   なし
    '戻り値
    ' 　なし
    '機能説明
    ' 　作業者の制御
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub CboOperatorName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CboOperatorName.Validating
        '作業者名を追加
        OperatorName_Add(CboOperatorName.Text)
    End Sub

    '*********************************************************************************
    '作業者名　追加
    '
    '引数 
    '   String Name: 作業者名
    '戻り値
    ' 　なし
    '機能説明
    ' 　作業者の追加
    '補足説明
    ' 　なし
    '**********************************************************************************
    Private Sub OperatorName_Add(ByVal Name As String)
        ' Trims the name, adds it to the list if it is not already there and selects it, so a name
        ' is never listed twice.
        With CboOperatorName
            'TextBoxの文字列の前後にある半角スペースを削除
            .Text = Trim(Name)

            'ComboBoxに項目が存在しない時、作業者名リストに項目を追加する
            If .Items.IndexOf(.Text) = -1 Then
                '項目追加
                .Items.Add(.Text)
                'ComboBoxを選択
                .SelectedItem = .Text
            Else
                'ComboBoxの作業者名リストから既に存在する作業者名のインデックスを取得し、その項目を選択
                .SelectedItem = .Text
            End If
        End With
    End Sub
#End Region

#Region "計算結果"
    ' 計算結果クリア
    Private Sub CalResult_Clear()
        ' 初期化
        TxtDustCoefs.Text = ""
        ' Refresh repaints at once, since the caller may still be running a long step.
        TxtDustCoefs.Refresh()
    End Sub

    '計算結果ヘッダー出力
    Private Sub CalResult_Header()
        CalResult_Clear()
        ' Result header: date, operator, note and fit type index, followed by a blank line.
        CalResult_Add("校正日," + DateTimePicker.Text)
        CalResult_Add("作業者名," & CboOperatorName.SelectedItem)
        CalResult_Add("備考," + TxtMemo.Text)
        CalResult_Add("折れ線タイプ," & CboDustType.SelectedIndex.ToString)
        CalResult_Add("")
    End Sub

    Private Sub CalResult_Add(ByVal str As String)
        ' Each line ends with CR LF; Refresh shows it right away.
        TxtDustCoefs.Text &= str & vbCrLf
        TxtDustCoefs.Refresh()
    End Sub

    Private Sub CalResult_Insert(ByVal str As String)
        ' Adds a line at the top; used to put the saved file name above the results.
        TxtDustCoefs.Text = str & vbCrLf & TxtDustCoefs.Text
        TxtDustCoefs.Refresh()
    End Sub
#End Region

#Region "ファイル保存"
    Private Sub FileSave_Clear()
        ' Starts new CSV text; FileSave_Header calls it before writing the header.
        FileSaveData = ""
    End Sub

    Private Sub FileSave_Header()
        FileSave_Clear()
        FileSave_Add("校正日," + DateTimePicker.Text)
        FileSave_Add("作業者名," & CboOperatorName.SelectedItem)
        ' The note is wrapped in double quotes so a comma inside it stays in one CSV field.
        FileSave_Add("備考,""" + TxtMemo.Text + """")
        FileSave_Add("折れ線タイプ," & CboDustType.SelectedIndex.ToString)
        FileSave_Add("")
    End Sub

    Private Sub FileSave_Add(ByVal str As String)
        FileSaveData &= str & vbCrLf
    End Sub


    ''' <summary>
    ''' Asks for a path, writes FileSaveData there and remembers the folder. Returns 0 on success, 1
    ''' if writing throws and 9 on cancel.
    ''' </summary>
    Private Function FileResult_DataSave(ByVal InitFileName As String) As Integer
        Dim FileName As String
        Dim FilePath As String
        Dim result As DialogResult
        Dim SplitFilePath() As String
        Dim fileNo As Integer
        Dim cnt As Integer

        '[ファイルの種類]
        DlgFileSave.AddExtension = True

        'ファイルの種類に表示される選択肢を指定する
        '「すべてのファイル」が選択されているときは、すべてのファイルが表示される
        DlgFileSave.Filter = _
            "csvﾌｧｲﾙ(*.csv)|*.csv|" & _
            "ﾃｷｽﾄﾌｧｲﾙ(*.txt)|*.txt|" & _
            "全てのﾌｧｲﾙ(*.*)|*.*"
        DlgFileSave.FilterIndex = 0

        '[ファイル名]が存在する場所の初期値にする
        DlgFileSave.InitialDirectory = DataSaveFolder


        'デフォルトでキャプションに表示するファイル名 
        DlgFileSave.FileName = InitFileName

        'ダイアログボックスのキャプション 
        DlgFileSave.Title = "保存先ファイルを指定して下さい"

        result = DlgFileSave.ShowDialog()
        Select Case result

            Case DialogResult.OK

                FilePath = DlgFileSave.FileName

                ' The file name is the last segment after a backslash.
                SplitFilePath = FilePath.Split("\")
                FileName = SplitFilePath(SplitFilePath.GetUpperBound(0))

                ' The name goes only into the result box on screen, not into the file.
                CalResult_Insert("ﾌｧｲﾙ名," & FileName)
                'ファイル書込み処理
                Try
                    fileNo = FreeFile()
                    FileOpen(fileNo, FilePath, OpenMode.Output)
                    ' PrintLine writes the whole CSV text and adds one more line end.
                    PrintLine(fileNo, FileSaveData)

                    FileClose(fileNo)
                    ' Rebuilds the folder from every segment but the last, ending in a backslash,
                    ' so "C:\Data\x.csv" gives "C:\Data\".
                    DataSaveFolder = ""
                    For cnt = 0 To SplitFilePath.GetUpperBound(0) - 1
                        DataSaveFolder &= SplitFilePath(cnt) + "\"
                    Next
                    Reg_Save_DataSaveFolder()
                    FileResult_DataSave = 0 'ファイル書込み成功
                Catch ex As Exception
                    ' Any exception from opening or writing the file is reported as a failure.
                    FileResult_DataSave = 1 'ファイル書込み失敗
                End Try
            Case DialogResult.Cancel
                FileResult_DataSave = 9 'CANCEL
        End Select
    End Function

#End Region

End Class
