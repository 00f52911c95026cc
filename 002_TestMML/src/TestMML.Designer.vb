<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TestMML
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rtfMML1 = New System.Windows.Forms.RichTextBox()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.btnPlay = New System.Windows.Forms.Button()
        Me.btnLoad = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog()
        Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
        Me.chkChannel1 = New System.Windows.Forms.CheckBox()
        Me.chkChannel2 = New System.Windows.Forms.CheckBox()
        Me.rtfMML2 = New System.Windows.Forms.RichTextBox()
        Me.chkChannel3 = New System.Windows.Forms.CheckBox()
        Me.rtfMML3 = New System.Windows.Forms.RichTextBox()
        Me.grpFile = New System.Windows.Forms.GroupBox()
        Me.radChannel3 = New System.Windows.Forms.RadioButton()
        Me.radChannel2 = New System.Windows.Forms.RadioButton()
        Me.radChannel1 = New System.Windows.Forms.RadioButton()
        Me.grpPlay = New System.Windows.Forms.GroupBox()
        Me.radMethod3 = New System.Windows.Forms.RadioButton()
        Me.radMethod2 = New System.Windows.Forms.RadioButton()
        Me.radMethod1 = New System.Windows.Forms.RadioButton()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabC = New System.Windows.Forms.TabPage()
        Me.tabD = New System.Windows.Forms.TabPage()
        Me.tabE = New System.Windows.Forms.TabPage()
        Me.tabF = New System.Windows.Forms.TabPage()
        Me.tabG = New System.Windows.Forms.TabPage()
        Me.tabA = New System.Windows.Forms.TabPage()
        Me.tabB = New System.Windows.Forms.TabPage()
        Me.radChordChannel3 = New System.Windows.Forms.RadioButton()
        Me.radChordChannel2 = New System.Windows.Forms.RadioButton()
        Me.radChordChannel1 = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.grpFile.SuspendLayout()
        Me.grpPlay.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tabD.SuspendLayout()
        Me.SuspendLayout()
        '
        'rtfMML1
        '
        Me.rtfMML1.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtfMML1.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.rtfMML1.Location = New System.Drawing.Point(12, 29)
        Me.rtfMML1.Name = "rtfMML1"
        Me.rtfMML1.Size = New System.Drawing.Size(712, 96)
        Me.rtfMML1.TabIndex = 9
        Me.rtfMML1.Text = ""
        '
        'btnStop
        '
        Me.btnStop.Font = New System.Drawing.Font("Times New Roman", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStop.Location = New System.Drawing.Point(175, 17)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(159, 55)
        Me.btnStop.TabIndex = 10
        Me.btnStop.Text = "STOP"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnPlay
        '
        Me.btnPlay.Font = New System.Drawing.Font("Times New Roman", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPlay.Location = New System.Drawing.Point(10, 17)
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(159, 55)
        Me.btnPlay.TabIndex = 11
        Me.btnPlay.Text = "PLAY"
        Me.btnPlay.UseVisualStyleBackColor = True
        '
        'btnLoad
        '
        Me.btnLoad.Font = New System.Drawing.Font("Times New Roman", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLoad.Location = New System.Drawing.Point(10, 17)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(159, 55)
        Me.btnLoad.TabIndex = 13
        Me.btnLoad.Text = "LOAD"
        Me.btnLoad.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Times New Roman", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.Location = New System.Drawing.Point(175, 17)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(159, 55)
        Me.btnSave.TabIndex = 12
        Me.btnSave.Text = "SAVE"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'dlgOpen
        '
        Me.dlgOpen.DefaultExt = "mml"
        Me.dlgOpen.FileName = "OpenFileDialog1"
        Me.dlgOpen.Filter = "MML Files (*.mml)|*.mml|Text Files (*.txt)|*.txt|All Files (*.*)|*.*"
        Me.dlgOpen.Title = "MMLデータの読込"
        '
        'dlgSave
        '
        Me.dlgSave.DefaultExt = "mml"
        Me.dlgSave.Filter = "MML Files (*.mml)|*.mml|Text Files (*.txt)|*.txt|All Files (*.*)|*.*"
        Me.dlgSave.Title = "MMLデータの保存"
        '
        'chkChannel1
        '
        Me.chkChannel1.AutoSize = True
        Me.chkChannel1.Checked = True
        Me.chkChannel1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkChannel1.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkChannel1.Location = New System.Drawing.Point(12, 9)
        Me.chkChannel1.Name = "chkChannel1"
        Me.chkChannel1.Size = New System.Drawing.Size(82, 19)
        Me.chkChannel1.TabIndex = 14
        Me.chkChannel1.Text = "Channel 1"
        Me.chkChannel1.UseVisualStyleBackColor = True
        '
        'chkChannel2
        '
        Me.chkChannel2.AutoSize = True
        Me.chkChannel2.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkChannel2.Location = New System.Drawing.Point(12, 131)
        Me.chkChannel2.Name = "chkChannel2"
        Me.chkChannel2.Size = New System.Drawing.Size(82, 19)
        Me.chkChannel2.TabIndex = 16
        Me.chkChannel2.Text = "Channel 2"
        Me.chkChannel2.UseVisualStyleBackColor = True
        '
        'rtfMML2
        '
        Me.rtfMML2.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtfMML2.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.rtfMML2.Location = New System.Drawing.Point(12, 151)
        Me.rtfMML2.Name = "rtfMML2"
        Me.rtfMML2.Size = New System.Drawing.Size(712, 96)
        Me.rtfMML2.TabIndex = 15
        Me.rtfMML2.Text = ""
        '
        'chkChannel3
        '
        Me.chkChannel3.AutoSize = True
        Me.chkChannel3.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkChannel3.Location = New System.Drawing.Point(12, 253)
        Me.chkChannel3.Name = "chkChannel3"
        Me.chkChannel3.Size = New System.Drawing.Size(82, 19)
        Me.chkChannel3.TabIndex = 18
        Me.chkChannel3.Text = "Channel 3"
        Me.chkChannel3.UseVisualStyleBackColor = True
        '
        'rtfMML3
        '
        Me.rtfMML3.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtfMML3.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.rtfMML3.Location = New System.Drawing.Point(12, 273)
        Me.rtfMML3.Name = "rtfMML3"
        Me.rtfMML3.Size = New System.Drawing.Size(712, 109)
        Me.rtfMML3.TabIndex = 17
        Me.rtfMML3.Text = ""
        '
        'grpFile
        '
        Me.grpFile.Controls.Add(Me.radChannel3)
        Me.grpFile.Controls.Add(Me.radChannel2)
        Me.grpFile.Controls.Add(Me.radChannel1)
        Me.grpFile.Controls.Add(Me.btnSave)
        Me.grpFile.Controls.Add(Me.btnLoad)
        Me.grpFile.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpFile.Location = New System.Drawing.Point(384, 393)
        Me.grpFile.Name = "grpFile"
        Me.grpFile.Size = New System.Drawing.Size(340, 97)
        Me.grpFile.TabIndex = 19
        Me.grpFile.TabStop = False
        Me.grpFile.Text = "File"
        '
        'radChannel3
        '
        Me.radChannel3.AutoSize = True
        Me.radChannel3.Location = New System.Drawing.Point(220, 75)
        Me.radChannel3.Name = "radChannel3"
        Me.radChannel3.Size = New System.Drawing.Size(81, 19)
        Me.radChannel3.TabIndex = 16
        Me.radChannel3.Text = "Channel 3"
        Me.radChannel3.UseVisualStyleBackColor = True
        '
        'radChannel2
        '
        Me.radChannel2.AutoSize = True
        Me.radChannel2.Location = New System.Drawing.Point(133, 75)
        Me.radChannel2.Name = "radChannel2"
        Me.radChannel2.Size = New System.Drawing.Size(81, 19)
        Me.radChannel2.TabIndex = 15
        Me.radChannel2.Text = "Channel 2"
        Me.radChannel2.UseVisualStyleBackColor = True
        '
        'radChannel1
        '
        Me.radChannel1.AutoSize = True
        Me.radChannel1.Checked = True
        Me.radChannel1.Location = New System.Drawing.Point(46, 75)
        Me.radChannel1.Name = "radChannel1"
        Me.radChannel1.Size = New System.Drawing.Size(81, 19)
        Me.radChannel1.TabIndex = 14
        Me.radChannel1.TabStop = True
        Me.radChannel1.Text = "Channel 1"
        Me.radChannel1.UseVisualStyleBackColor = True
        '
        'grpPlay
        '
        Me.grpPlay.Controls.Add(Me.radMethod3)
        Me.grpPlay.Controls.Add(Me.radMethod2)
        Me.grpPlay.Controls.Add(Me.radMethod1)
        Me.grpPlay.Controls.Add(Me.btnPlay)
        Me.grpPlay.Controls.Add(Me.btnStop)
        Me.grpPlay.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpPlay.Location = New System.Drawing.Point(12, 393)
        Me.grpPlay.Name = "grpPlay"
        Me.grpPlay.Size = New System.Drawing.Size(340, 97)
        Me.grpPlay.TabIndex = 20
        Me.grpPlay.TabStop = False
        Me.grpPlay.Text = "Play"
        '
        'radMethod3
        '
        Me.radMethod3.AutoSize = True
        Me.radMethod3.Location = New System.Drawing.Point(222, 75)
        Me.radMethod3.Name = "radMethod3"
        Me.radMethod3.Size = New System.Drawing.Size(75, 19)
        Me.radMethod3.TabIndex = 19
        Me.radMethod3.Text = "Method 3"
        Me.radMethod3.UseVisualStyleBackColor = True
        '
        'radMethod2
        '
        Me.radMethod2.AutoSize = True
        Me.radMethod2.Location = New System.Drawing.Point(135, 75)
        Me.radMethod2.Name = "radMethod2"
        Me.radMethod2.Size = New System.Drawing.Size(75, 19)
        Me.radMethod2.TabIndex = 18
        Me.radMethod2.Text = "Method 2"
        Me.radMethod2.UseVisualStyleBackColor = True
        '
        'radMethod1
        '
        Me.radMethod1.AutoSize = True
        Me.radMethod1.Checked = True
        Me.radMethod1.Location = New System.Drawing.Point(48, 75)
        Me.radMethod1.Name = "radMethod1"
        Me.radMethod1.Size = New System.Drawing.Size(75, 19)
        Me.radMethod1.TabIndex = 17
        Me.radMethod1.TabStop = True
        Me.radMethod1.Text = "Method 1"
        Me.radMethod1.UseVisualStyleBackColor = True
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(644, 4)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(79, 20)
        Me.btnTest.TabIndex = 21
        Me.btnTest.Text = "TEST"
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabC)
        Me.TabControl1.Controls.Add(Me.tabD)
        Me.TabControl1.Controls.Add(Me.tabE)
        Me.TabControl1.Controls.Add(Me.tabF)
        Me.TabControl1.Controls.Add(Me.tabG)
        Me.TabControl1.Controls.Add(Me.tabA)
        Me.TabControl1.Controls.Add(Me.tabB)
        Me.TabControl1.Location = New System.Drawing.Point(12, 509)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(710, 198)
        Me.TabControl1.TabIndex = 22
        '
        'tabC
        '
        Me.tabC.Location = New System.Drawing.Point(4, 21)
        Me.tabC.Name = "tabC"
        Me.tabC.Padding = New System.Windows.Forms.Padding(3)
        Me.tabC.Size = New System.Drawing.Size(702, 173)
        Me.tabC.TabIndex = 0
        Me.tabC.Text = "C"
        Me.tabC.UseVisualStyleBackColor = True
        '
        'tabD
        '
        Me.tabD.Controls.Add(Me.Label1)
        Me.tabD.Location = New System.Drawing.Point(4, 21)
        Me.tabD.Name = "tabD"
        Me.tabD.Padding = New System.Windows.Forms.Padding(3)
        Me.tabD.Size = New System.Drawing.Size(702, 173)
        Me.tabD.TabIndex = 1
        Me.tabD.Text = "D"
        Me.tabD.UseVisualStyleBackColor = True
        '
        'tabE
        '
        Me.tabE.Location = New System.Drawing.Point(4, 21)
        Me.tabE.Name = "tabE"
        Me.tabE.Size = New System.Drawing.Size(702, 173)
        Me.tabE.TabIndex = 2
        Me.tabE.Text = "E"
        Me.tabE.UseVisualStyleBackColor = True
        '
        'tabF
        '
        Me.tabF.Location = New System.Drawing.Point(4, 21)
        Me.tabF.Name = "tabF"
        Me.tabF.Size = New System.Drawing.Size(702, 173)
        Me.tabF.TabIndex = 3
        Me.tabF.Text = "F"
        Me.tabF.UseVisualStyleBackColor = True
        '
        'tabG
        '
        Me.tabG.Location = New System.Drawing.Point(4, 21)
        Me.tabG.Name = "tabG"
        Me.tabG.Size = New System.Drawing.Size(702, 173)
        Me.tabG.TabIndex = 4
        Me.tabG.Text = "G"
        Me.tabG.UseVisualStyleBackColor = True
        '
        'tabA
        '
        Me.tabA.Location = New System.Drawing.Point(4, 21)
        Me.tabA.Name = "tabA"
        Me.tabA.Size = New System.Drawing.Size(702, 173)
        Me.tabA.TabIndex = 5
        Me.tabA.Text = "A"
        Me.tabA.UseVisualStyleBackColor = True
        '
        'tabB
        '
        Me.tabB.Location = New System.Drawing.Point(4, 21)
        Me.tabB.Name = "tabB"
        Me.tabB.Size = New System.Drawing.Size(702, 173)
        Me.tabB.TabIndex = 6
        Me.tabB.Text = "B"
        Me.tabB.UseVisualStyleBackColor = True
        '
        'radChordChannel3
        '
        Me.radChordChannel3.AutoSize = True
        Me.radChordChannel3.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radChordChannel3.Location = New System.Drawing.Point(419, 709)
        Me.radChordChannel3.Name = "radChordChannel3"
        Me.radChordChannel3.Size = New System.Drawing.Size(81, 19)
        Me.radChordChannel3.TabIndex = 25
        Me.radChordChannel3.Text = "Channel 3"
        Me.radChordChannel3.UseVisualStyleBackColor = True
        '
        'radChordChannel2
        '
        Me.radChordChannel2.AutoSize = True
        Me.radChordChannel2.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radChordChannel2.Location = New System.Drawing.Point(332, 709)
        Me.radChordChannel2.Name = "radChordChannel2"
        Me.radChordChannel2.Size = New System.Drawing.Size(81, 19)
        Me.radChordChannel2.TabIndex = 24
        Me.radChordChannel2.Text = "Channel 2"
        Me.radChordChannel2.UseVisualStyleBackColor = True
        '
        'radChordChannel1
        '
        Me.radChordChannel1.AutoSize = True
        Me.radChordChannel1.Checked = True
        Me.radChordChannel1.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radChordChannel1.Location = New System.Drawing.Point(245, 709)
        Me.radChordChannel1.Name = "radChordChannel1"
        Me.radChordChannel1.Size = New System.Drawing.Size(81, 19)
        Me.radChordChannel1.TabIndex = 23
        Me.radChordChannel1.TabStop = True
        Me.radChordChannel1.Text = "Channel 1"
        Me.radChordChannel1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(248, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        '
        'TestMML
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(739, 735)
        Me.Controls.Add(Me.radChordChannel3)
        Me.Controls.Add(Me.radChordChannel2)
        Me.Controls.Add(Me.radChordChannel1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.grpPlay)
        Me.Controls.Add(Me.grpFile)
        Me.Controls.Add(Me.chkChannel3)
        Me.Controls.Add(Me.rtfMML3)
        Me.Controls.Add(Me.chkChannel2)
        Me.Controls.Add(Me.rtfMML2)
        Me.Controls.Add(Me.chkChannel1)
        Me.Controls.Add(Me.rtfMML1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "TestMML"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MMLテスト"
        Me.grpFile.ResumeLayout(False)
        Me.grpFile.PerformLayout()
        Me.grpPlay.ResumeLayout(False)
        Me.grpPlay.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.tabD.ResumeLayout(False)
        Me.tabD.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rtfMML1 As System.Windows.Forms.RichTextBox
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnPlay As System.Windows.Forms.Button
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents dlgSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents chkChannel1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkChannel2 As System.Windows.Forms.CheckBox
    Friend WithEvents rtfMML2 As System.Windows.Forms.RichTextBox
    Friend WithEvents chkChannel3 As System.Windows.Forms.CheckBox
    Friend WithEvents rtfMML3 As System.Windows.Forms.RichTextBox
    Friend WithEvents grpFile As System.Windows.Forms.GroupBox
    Friend WithEvents radChannel3 As System.Windows.Forms.RadioButton
    Friend WithEvents radChannel2 As System.Windows.Forms.RadioButton
    Friend WithEvents radChannel1 As System.Windows.Forms.RadioButton
    Friend WithEvents grpPlay As System.Windows.Forms.GroupBox
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents radMethod3 As System.Windows.Forms.RadioButton
    Friend WithEvents radMethod2 As System.Windows.Forms.RadioButton
    Friend WithEvents radMethod1 As System.Windows.Forms.RadioButton
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabC As System.Windows.Forms.TabPage
    Friend WithEvents tabD As System.Windows.Forms.TabPage
    Friend WithEvents tabE As System.Windows.Forms.TabPage
    Friend WithEvents tabF As System.Windows.Forms.TabPage
    Friend WithEvents tabG As System.Windows.Forms.TabPage
    Friend WithEvents tabA As System.Windows.Forms.TabPage
    Friend WithEvents tabB As System.Windows.Forms.TabPage
    Friend WithEvents radChordChannel3 As System.Windows.Forms.RadioButton
    Friend WithEvents radChordChannel2 As System.Windows.Forms.RadioButton
    Friend WithEvents radChordChannel1 As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
