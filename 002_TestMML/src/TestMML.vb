''' <summary>
''' Lets a user write MML text in three boxes, play it through one shared Squid.MML player, and load
''' or save each box as plain text. The form load handler creates Player and builds 180 chord labels
''' across seven tab pages. Clicking a label appends its bracketed name to a chosen box, and
''' hovering over a label changes its colour. The Play button drives the player in one of three
''' ways: a Play call per checked box after switching Channel, one call with an array of the checked
''' texts, or one call with MmlSet entries that carry their own channel numbers. Player is disposed
''' when the form closes.
''' </summary>
Public Class TestMML
    'MMLプレーヤー
    Private Player As Squid.MML

    ''' <summary>
    ''' Messages for the error code that Play returns through its second argument. The code is used
    ''' directly as an index, so the order must follow the player's codes.
    ''' </summary>
    Private ErrMes() As String = {"", _
                                  "MML文字列が指定されて居ません！", _
                                  "現在再生中です！", _
                                  "再生中に例外が発生しました！", _
                                  "テンポの指定に間違いが有ります！", _
                                  "オクターブの指定に間違いが有ります！", _
                                  "音長の指定に間違いが有ります！", _
                                  "ゲート・ステップ比の指定に間違いが有ります！", _
                                  "音量の指定に間違いが有ります！", _
                                  "音色の指定に間違いが有ります！", _
                                  "未対応の文字が使用されて居ます！"}

    ''' <summary>
    ''' One label per chord name index from 0 to 179, filled in by the load handler; the bound must
    ''' match the loop there.
    ''' </summary>
    Private lblChord(179) As Label

    ''' <summary>
    ''' Player must be created here before any button handler runs, because those handlers use it
    ''' without a null check.
    ''' </summary>
    Private Sub TestMML_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '宣言
        Player = New Squid.MML
        'Playerの設定
        Player.Channel = 0
        '和音ボタンの作成
        For i As Integer = 0 To 179
            lblChord(i) = New Label
            With lblChord(i)
                ' A column pitch of 113 and a row pitch of 32 leave gaps of 6 and 10 pixels
                ' between these 107 by 22 labels.
                .Size = New Size(107, 22)
                .BackColor = Color.Blue
                .ForeColor = Color.White
                .Font = New Font("ＭＳ Ｐ明朝", 9.75, FontStyle.Bold, GraphicsUnit.Point)
                ' The label shows exactly the text that ChordLabel_Click later writes into the MML
                ' box.
                .Text = Squid.MML.ChordName(i)
                .TextAlign = ContentAlignment.MiddleCenter
                ' Indices are split into consecutive blocks, one per tab. The blocks 0–14 on C and
                ' 105–119 on G use three columns, and each other block of 30 uses six columns.
                ' Within a block, n is the offset from the block start. Example: i = 20 gives n =
                ' 5 on tab D, so x = 5*113+15 = 580 and y = 0*32+13 = 13, the last cell of the
                ' first row.
                If i < 15 Then
                    Dim n = i
                    .Location = New Point((n Mod 3) * 113 + 15, (n \ 3) * 32 + 13)
                    tabC.Controls.Add(lblChord(i))
                Else
                    If i < 45 Then
                        Dim n = (i - 15)
                        .Location = New Point((n Mod 6) * 113 + 15, (n \ 6) * 32 + 13)
                        tabD.Controls.Add(lblChord(i))
                    Else
                        If i < 75 Then
                            Dim n = (i - 45)
                            .Location = New Point((n Mod 6) * 113 + 15, (n \ 6) * 32 + 13)
                            tabE.Controls.Add(lblChord(i))
                        Else
                            If i < 105 Then
                                Dim n = (i - 75)
                                .Location = New Point((n Mod 6) * 113 + 15, (n \ 6) * 32 + 13)
                                tabF.Controls.Add(lblChord(i))
                            Else
                                If i < 120 Then
                                    Dim n = (i - 105)
                                    .Location = New Point((n Mod 3) * 113 + 15, (n \ 3) * 32 + 13)
                                    tabG.Controls.Add(lblChord(i))
                                Else
                                    If i < 150 Then
                                        Dim n = (i - 120)
                                        .Location = New Point((n Mod 6) * 113 + 15, (n \ 6) * 32 + 13)
                                        tabA.Controls.Add(lblChord(i))
                                    Else
                                        Dim n = (i - 150)
                                        .Location = New Point((n Mod 6) * 113 + 15, (n \ 6) * 32 + 13)
                                        tabB.Controls.Add(lblChord(i))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
            'イベントの登録と事後処理
            AddHandler lblChord(i).Click, AddressOf ChordLabel_Click
            ' All 180 labels share the three handlers below, which find the label through sender.
            AddHandler lblChord(i).MouseEnter, AddressOf ChordLabel_MouseEnter
            AddHandler lblChord(i).MouseLeave, AddressOf ChordLabel_MouseLeave
        Next
    End Sub

    ''' <summary>
    ''' Disposal is skipped when Player was never created.
    ''' </summary>
    Private Sub TestMML_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        'MIDIデバイスを閉じる
        If Player IsNot Nothing Then Player.Dispose()
    End Sub

    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        If radMethod1.Checked Then
            '第一の方法
            Try
                ' ErrChar is reused by all three Play calls, and each failing call shows the
                ' message for the code it returned.
                Dim ErrChar As Integer = 0
                ' Channel is a setting on the single player, so it is changed before each Play
                ' call. Boxes 1 to 3 go to channels 0 to 2, and the last value set stays on the
                ' player afterwards.
                If chkChannel1.Checked Then
                    'チャンネル１の再生
                    Player.Channel = 0
                    If Not Player.Play(rtfMML1.Text, ErrChar) Then
                        '不当なMMLの時、エラーメッセージを表示
                        MessageBox.Show(ErrMes(ErrChar), "例外", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
                If chkChannel2.Checked Then
                    'チャンネル２の再生
                    Player.Channel = 1
                    If Not Player.Play(rtfMML2.Text, ErrChar) Then
                        '不当なMMLの時、エラーメッセージを表示
                        MessageBox.Show(ErrMes(ErrChar), "例外", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
                If chkChannel3.Checked Then
                    'チャンネル３の再生
                    Player.Channel = 2
                    If Not Player.Play(rtfMML3.Text, ErrChar) Then
                        '不当なMMLの時、エラーメッセージを表示
                        MessageBox.Show(ErrMes(ErrChar), "例外", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            Catch ex As Exception
                ' An exception from any call skips the channels after it for this click.
                MessageBox.Show(ex.Message, "例外", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        ElseIf radMethod2.Checked Then
            '第二の方法
            Dim mmls(2) As String
            ' idx counts the checked boxes while packing their texts into the front of mmls, so
            ' unchecked boxes leave no gaps.
            Dim idx As Integer = 0
            If chkChannel1.Checked Then
                mmls(idx) = rtfMML1.Text
                idx += 1
            End If
            If chkChannel2.Checked Then
                mmls(idx) = rtfMML2.Text
                idx += 1
            End If
            If chkChannel3.Checked Then
                mmls(idx) = rtfMML3.Text
                idx += 1
            End If
            ' idx - 1 picks the array length. With boxes 1 and 3 checked, idx is 2, so Case 1
            ' passes {text1, text3}. With no box checked, idx - 1 is -1 and nothing plays.
            Select Case idx - 1
                Case 0
                    Player.Play(New String() {mmls(0)})
                Case 1
                    Player.Play(New String() {mmls(0), mmls(1)})
                Case 2
                    Player.Play(New String() {mmls(0), mmls(1), mmls(2)})
            End Select
        Else
            '第三の方法
            Dim mmls(2) As Squid.MML.MmlSet
            ' Same packing as the second method, but each entry also carries its own channel
            ' number instead of using Player.Channel: 1, 3 or 5 for boxes 1 to 3.
            Dim idx As Integer = 0
            If chkChannel1.Checked Then
                mmls(idx).Channel = 1
                mmls(idx).MML = rtfMML1.Text
                idx += 1
            End If
            If chkChannel2.Checked Then
                mmls(idx).Channel = 3
                mmls(idx).MML = rtfMML2.Text
                idx += 1
            End If
            If chkChannel3.Checked Then
                mmls(idx).Channel = 5
                mmls(idx).MML = rtfMML3.Text
                idx += 1
            End If
            ' Same length selection as above; with no box checked, no call is made.
            Select Case idx - 1
                Case 0
                    Player.Play(New Squid.MML.MmlSet() {mmls(0)})
                Case 1
                    Player.Play(New Squid.MML.MmlSet() {mmls(0), mmls(1)})
                Case 2
                    Player.Play(New Squid.MML.MmlSet() {mmls(0), mmls(1), mmls(2)})
            End Select
        End If

    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        ' A False result from StopAll is the only failure reported here.
        If Not Player.StopAll() Then
            MessageBox.Show("例外が発生しました！", "例外", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        'ファイルを読込ませる
        If dlgOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            '拡張子の判定
            Dim FileName As String = dlgOpen.FileName
            ' The extension is the text after the last dot, lowercased, so "Song.MML" is accepted.
            ' A name with no dot yields the whole name, which is rejected unless it is exactly mml
            ' or txt.
            Dim Ext As String = FileName.Substring(FileName.LastIndexOf(".") + 1).ToLower
            Select Case Ext
                Case "mml", "txt"
                    'テキスト、MML
                Case Else
                    'それ以外の拡張子は、未対応
                    MessageBox.Show("未対応のファイルです！", "読込エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
            End Select
            'チャンネルの判定
            If radChannel1.Checked Then
                ' The channel radio buttons pick the box that receives the file; the third box is
                ' used when neither of the first two is checked.
                rtfMML1.Clear()
                rtfMML1.LoadFile(FileName, RichTextBoxStreamType.PlainText)
            ElseIf radChannel2.Checked Then
                rtfMML2.Clear()
                rtfMML2.LoadFile(FileName, RichTextBoxStreamType.PlainText)
            Else
                rtfMML3.Clear()
                rtfMML3.LoadFile(FileName, RichTextBoxStreamType.PlainText)
            End If
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        'ファイルに書込ませる
        If dlgSave.ShowDialog() = Windows.Forms.DialogResult.OK Then
            '拡張子の判定
            Dim FileName As String = dlgSave.FileName
            ' Same extension rule as when loading.
            Dim Ext As String = FileName.Substring(FileName.LastIndexOf(".") + 1).ToLower
            Select Case Ext
                Case "mml", "txt"
                    'テキスト、MML
                Case Else
                    'それ以外の拡張子は、未対応
                    MessageBox.Show("未対応のファイルです！", "保存エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
            End Select
            'チャンネルの判定
            If radChannel1.Checked Then
                ' Saves the chosen box as plain text, so no formatting is kept.
                rtfMML1.SaveFile(FileName, RichTextBoxStreamType.PlainText)
            ElseIf radChannel2.Checked Then
                rtfMML2.SaveFile(FileName, RichTextBoxStreamType.PlainText)
            Else
                rtfMML3.SaveFile(FileName, RichTextBoxStreamType.PlainText)
            End If
        End If
    End Sub

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Player.Test()
    End Sub

    '和音のクリック時のイベント
    'TEXT_BOXに文字を列記する
    Private Sub ChordLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' sender is always one of the chord labels, because this handler is attached only in the
        ' load handler.
        Dim o As Label = sender
        'チャンネルの判定
        If radChordChannel1.Checked Then
            ' Appends the chord name wrapped in brackets, so a label reading X adds "[X]" at the
            ' end of the chosen box. The third box is used when neither of the first two chord
            ' channel buttons is checked.
            rtfMML1.Text &= "[" & o.Text & "]"
        ElseIf radChordChannel2.Checked Then
            rtfMML2.Text &= "[" & o.Text & "]"
        Else
            rtfMML3.Text &= "[" & o.Text & "]"
        End If
    End Sub

    '和音のマウスが乗ったとき
    'ラベルの背景色を赤にする
    Private Sub ChordLabel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim o As Label = sender
        ' The label stays red while hovered, and MouseLeave restores the blue set in the load
        ' handler.
        o.BackColor = Color.Red
    End Sub

    '和音からマウスが離れたとき
    'ラベルの背景色を青に戻す
    Private Sub ChordLabel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim o As Label = sender
        ' This must match the colour set in the load handler, or labels look different after their
        ' first hover.
        o.BackColor = Color.Blue
    End Sub

End Class
