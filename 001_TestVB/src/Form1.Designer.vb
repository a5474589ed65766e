<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.RichTextBoxPunk2 = New System.Windows.Forms.RichTextBox
        Me.RichTextBoxAllgInfo = New System.Windows.Forms.RichTextBox
        Me.TextBoxFarbe = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.BtnLinie = New System.Windows.Forms.Button
        Me.ListViewPrjInfo = New System.Windows.Forms.ListView
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.Button_Sbw_Sample = New System.Windows.Forms.Button
        Me.Button_Mbw_Sample = New System.Windows.Forms.Button
        Me.Label_Info = New System.Windows.Forms.Label
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(701, 313)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.RichTextBoxPunk2)
        Me.TabPage1.Controls.Add(Me.RichTextBoxAllgInfo)
        Me.TabPage1.Controls.Add(Me.TextBoxFarbe)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.BtnLinie)
        Me.TabPage1.Controls.Add(Me.ListViewPrjInfo)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(693, 287)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Wps Allgemein"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'RichTextBoxPunk2
        '
        Me.RichTextBoxPunk2.BackColor = System.Drawing.SystemColors.Info
        Me.RichTextBoxPunk2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBoxPunk2.Location = New System.Drawing.Point(7, 196)
        Me.RichTextBoxPunk2.Name = "RichTextBoxPunk2"
        Me.RichTextBoxPunk2.Size = New System.Drawing.Size(392, 85)
        Me.RichTextBoxPunk2.TabIndex = 5
        Me.RichTextBoxPunk2.Text = ""
        '
        'RichTextBoxAllgInfo
        '
        Me.RichTextBoxAllgInfo.BackColor = System.Drawing.SystemColors.Info
        Me.RichTextBoxAllgInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBoxAllgInfo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.RichTextBoxAllgInfo.Location = New System.Drawing.Point(3, 4)
        Me.RichTextBoxAllgInfo.Name = "RichTextBoxAllgInfo"
        Me.RichTextBoxAllgInfo.Size = New System.Drawing.Size(396, 148)
        Me.RichTextBoxAllgInfo.TabIndex = 4
        Me.RichTextBoxAllgInfo.Text = resources.GetString("RichTextBoxAllgInfo.Text")
        '
        'TextBoxFarbe
        '
        Me.TextBoxFarbe.Location = New System.Drawing.Point(223, 167)
        Me.TextBoxFarbe.Name = "TextBoxFarbe"
        Me.TextBoxFarbe.Size = New System.Drawing.Size(43, 20)
        Me.TextBoxFarbe.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(166, 170)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Farbe Nr:"
        '
        'BtnLinie
        '
        Me.BtnLinie.Location = New System.Drawing.Point(16, 167)
        Me.BtnLinie.Name = "BtnLinie"
        Me.BtnLinie.Size = New System.Drawing.Size(125, 23)
        Me.BtnLinie.TabIndex = 1
        Me.BtnLinie.Text = "Start Punkteingabe"
        Me.BtnLinie.UseVisualStyleBackColor = True
        '
        'ListViewPrjInfo
        '
        Me.ListViewPrjInfo.Location = New System.Drawing.Point(405, 3)
        Me.ListViewPrjInfo.Name = "ListViewPrjInfo"
        Me.ListViewPrjInfo.Size = New System.Drawing.Size(282, 278)
        Me.ListViewPrjInfo.TabIndex = 0
        Me.ListViewPrjInfo.UseCompatibleStateImageBehavior = False
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label_Info)
        Me.TabPage2.Controls.Add(Me.Button_Mbw_Sample)
        Me.TabPage2.Controls.Add(Me.Button_Sbw_Sample)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(693, 287)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Matten, Stabstahl"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Button_Sbw_Sample
        '
        Me.Button_Sbw_Sample.Location = New System.Drawing.Point(52, 39)
        Me.Button_Sbw_Sample.Name = "Button_Sbw_Sample"
        Me.Button_Sbw_Sample.Size = New System.Drawing.Size(283, 53)
        Me.Button_Sbw_Sample.TabIndex = 0
        Me.Button_Sbw_Sample.Text = "Punkt für Stabstahlmakro "
        Me.Button_Sbw_Sample.UseVisualStyleBackColor = True
        '
        'Button_Mbw_Sample
        '
        Me.Button_Mbw_Sample.Location = New System.Drawing.Point(52, 150)
        Me.Button_Mbw_Sample.Name = "Button_Mbw_Sample"
        Me.Button_Mbw_Sample.Size = New System.Drawing.Size(283, 53)
        Me.Button_Mbw_Sample.TabIndex = 0
        Me.Button_Mbw_Sample.Text = "Punkt für Mattenlmakro "
        Me.Button_Mbw_Sample.UseVisualStyleBackColor = True
        '
        'Label_Info
        '
        Me.Label_Info.AutoSize = True
        Me.Label_Info.Location = New System.Drawing.Point(455, 116)
        Me.Label_Info.Name = "Label_Info"
        Me.Label_Info.Size = New System.Drawing.Size(39, 13)
        Me.Label_Info.TabIndex = 1
        Me.Label_Info.Text = "Label2"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(725, 337)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "Form1"
        Me.Opacity = 0.9
        Me.Text = "Form1"
        Me.TopMost = True
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents ListViewPrjInfo As System.Windows.Forms.ListView
    Friend WithEvents TextBoxFarbe As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BtnLinie As System.Windows.Forms.Button
    Friend WithEvents RichTextBoxAllgInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents RichTextBoxPunk2 As System.Windows.Forms.RichTextBox
    Friend WithEvents Button_Mbw_Sample As System.Windows.Forms.Button
    Friend WithEvents Button_Sbw_Sample As System.Windows.Forms.Button
    Friend WithEvents Label_Info As System.Windows.Forms.Label

End Class
