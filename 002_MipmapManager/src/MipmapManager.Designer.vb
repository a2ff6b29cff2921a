<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MipmapManager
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
        Me.gbMipmaps = New System.Windows.Forms.GroupBox()
        Me.chkMipmaps_Dither = New System.Windows.Forms.CheckBox()
        Me.rbMipmaps_No = New System.Windows.Forms.RadioButton()
        Me.rbMipmaps_Yes = New System.Windows.Forms.RadioButton()
        Me.chkUpdate = New System.Windows.Forms.CheckBox()
        Me.btnFileName = New System.Windows.Forms.Button()
        Me.lblMask = New System.Windows.Forms.Label()
        Me.tbMask = New System.Windows.Forms.TextBox()
        Me.chkSubDir = New System.Windows.Forms.CheckBox()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.btnPath_Save = New System.Windows.Forms.Button()
        Me.tbPath_Save = New System.Windows.Forms.TextBox()
        Me.btnPath_Source = New System.Windows.Forms.Button()
        Me.tbPath_Source = New System.Windows.Forms.TextBox()
        Me.lblPath_Source = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnListFiles = New System.Windows.Forms.Button()
        Me.gbMipmaps.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMipmaps
        '
        Me.gbMipmaps.Controls.Add(Me.chkMipmaps_Dither)
        Me.gbMipmaps.Controls.Add(Me.rbMipmaps_No)
        Me.gbMipmaps.Controls.Add(Me.rbMipmaps_Yes)
        Me.gbMipmaps.Location = New System.Drawing.Point(134, 182)
        Me.gbMipmaps.Name = "gbMipmaps"
        Me.gbMipmaps.Size = New System.Drawing.Size(326, 49)
        Me.gbMipmaps.TabIndex = 107
        Me.gbMipmaps.TabStop = False
        '
        'chkMipmaps_Dither
        '
        Me.chkMipmaps_Dither.AutoSize = True
        Me.chkMipmaps_Dither.Location = New System.Drawing.Point(104, 20)
        Me.chkMipmaps_Dither.Name = "chkMipmaps_Dither"
        Me.chkMipmaps_Dither.Size = New System.Drawing.Size(54, 17)
        Me.chkMipmaps_Dither.TabIndex = 88
        Me.chkMipmaps_Dither.Text = "Dither"
        Me.chkMipmaps_Dither.UseVisualStyleBackColor = True
        '
        'rbMipmaps_No
        '
        Me.rbMipmaps_No.AllowDrop = True
        Me.rbMipmaps_No.AutoSize = True
        Me.rbMipmaps_No.Location = New System.Drawing.Point(207, 19)
        Me.rbMipmaps_No.Name = "rbMipmaps_No"
        Me.rbMipmaps_No.Size = New System.Drawing.Size(101, 17)
        Me.rbMipmaps_No.TabIndex = 87
        Me.rbMipmaps_No.Text = "Delete Mipmaps"
        Me.rbMipmaps_No.UseVisualStyleBackColor = True
        '
        'rbMipmaps_Yes
        '
        Me.rbMipmaps_Yes.AutoSize = True
        Me.rbMipmaps_Yes.Location = New System.Drawing.Point(9, 19)
        Me.rbMipmaps_Yes.Name = "rbMipmaps_Yes"
        Me.rbMipmaps_Yes.Size = New System.Drawing.Size(89, 17)
        Me.rbMipmaps_Yes.TabIndex = 86
        Me.rbMipmaps_Yes.Text = "Add Mipmaps"
        Me.rbMipmaps_Yes.UseVisualStyleBackColor = True
        '
        'chkUpdate
        '
        Me.chkUpdate.AutoSize = True
        Me.chkUpdate.Location = New System.Drawing.Point(94, 128)
        Me.chkUpdate.Name = "chkUpdate"
        Me.chkUpdate.Size = New System.Drawing.Size(101, 17)
        Me.chkUpdate.TabIndex = 101
        Me.chkUpdate.Text = "Update Source "
        Me.chkUpdate.UseVisualStyleBackColor = True
        '
        'btnFileName
        '
        Me.btnFileName.Location = New System.Drawing.Point(395, 77)
        Me.btnFileName.Name = "btnFileName"
        Me.btnFileName.Size = New System.Drawing.Size(56, 30)
        Me.btnFileName.TabIndex = 98
        Me.btnFileName.Text = "Select"
        Me.btnFileName.UseVisualStyleBackColor = True
        '
        'lblMask
        '
        Me.lblMask.AutoSize = True
        Me.lblMask.Location = New System.Drawing.Point(109, 86)
        Me.lblMask.Name = "lblMask"
        Me.lblMask.Size = New System.Drawing.Size(80, 13)
        Me.lblMask.TabIndex = 97
        Me.lblMask.Text = "Mask/Filename"
        '
        'tbMask
        '
        Me.tbMask.Location = New System.Drawing.Point(197, 83)
        Me.tbMask.Name = "tbMask"
        Me.tbMask.Size = New System.Drawing.Size(184, 20)
        Me.tbMask.TabIndex = 96
        '
        'chkSubDir
        '
        Me.chkSubDir.AutoSize = True
        Me.chkSubDir.Location = New System.Drawing.Point(206, 52)
        Me.chkSubDir.Name = "chkSubDir"
        Me.chkSubDir.Size = New System.Drawing.Size(120, 17)
        Me.chkSubDir.TabIndex = 95
        Me.chkSubDir.Text = "Include Sub-Folders"
        Me.chkSubDir.UseVisualStyleBackColor = True
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(238, 250)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(110, 31)
        Me.btnGo.TabIndex = 94
        Me.btnGo.Text = "Process Textures"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'btnPath_Save
        '
        Me.btnPath_Save.Location = New System.Drawing.Point(486, 145)
        Me.btnPath_Save.Name = "btnPath_Save"
        Me.btnPath_Save.Size = New System.Drawing.Size(56, 30)
        Me.btnPath_Save.TabIndex = 93
        Me.btnPath_Save.Text = "Select"
        Me.btnPath_Save.UseVisualStyleBackColor = True
        '
        'tbPath_Save
        '
        Me.tbPath_Save.Location = New System.Drawing.Point(93, 151)
        Me.tbPath_Save.Name = "tbPath_Save"
        Me.tbPath_Save.Size = New System.Drawing.Size(379, 20)
        Me.tbPath_Save.TabIndex = 92
        '
        'btnPath_Source
        '
        Me.btnPath_Source.Location = New System.Drawing.Point(486, 20)
        Me.btnPath_Source.Name = "btnPath_Source"
        Me.btnPath_Source.Size = New System.Drawing.Size(56, 30)
        Me.btnPath_Source.TabIndex = 91
        Me.btnPath_Source.Text = "Select"
        Me.btnPath_Source.UseVisualStyleBackColor = True
        '
        'tbPath_Source
        '
        Me.tbPath_Source.Location = New System.Drawing.Point(94, 26)
        Me.tbPath_Source.Name = "tbPath_Source"
        Me.tbPath_Source.Size = New System.Drawing.Size(378, 20)
        Me.tbPath_Source.TabIndex = 90
        '
        'lblPath_Source
        '
        Me.lblPath_Source.AutoSize = True
        Me.lblPath_Source.Location = New System.Drawing.Point(15, 29)
        Me.lblPath_Source.Name = "lblPath_Source"
        Me.lblPath_Source.Size = New System.Drawing.Size(73, 13)
        Me.lblPath_Source.TabIndex = 89
        Me.lblPath_Source.Text = "Source Folder"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 154)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 13)
        Me.Label1.TabIndex = 108
        Me.Label1.Text = "Save Folder"
        '
        'btnListFiles
        '
        Me.btnListFiles.Location = New System.Drawing.Point(486, 77)
        Me.btnListFiles.Name = "btnListFiles"
        Me.btnListFiles.Size = New System.Drawing.Size(56, 30)
        Me.btnListFiles.TabIndex = 109
        Me.btnListFiles.Text = "List Files"
        Me.btnListFiles.UseVisualStyleBackColor = True
        '
        'MipmapManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(576, 302)
        Me.Controls.Add(Me.btnListFiles)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.gbMipmaps)
        Me.Controls.Add(Me.chkUpdate)
        Me.Controls.Add(Me.btnFileName)
        Me.Controls.Add(Me.lblMask)
        Me.Controls.Add(Me.tbMask)
        Me.Controls.Add(Me.chkSubDir)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.btnPath_Save)
        Me.Controls.Add(Me.tbPath_Save)
        Me.Controls.Add(Me.btnPath_Source)
        Me.Controls.Add(Me.tbPath_Source)
        Me.Controls.Add(Me.lblPath_Source)
        Me.Name = "MipmapManager"
        Me.Text = "MipMap Manager"
        Me.gbMipmaps.ResumeLayout(False)
        Me.gbMipmaps.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbMipmaps As System.Windows.Forms.GroupBox
    Friend WithEvents chkMipmaps_Dither As System.Windows.Forms.CheckBox
    Friend WithEvents rbMipmaps_No As System.Windows.Forms.RadioButton
    Friend WithEvents rbMipmaps_Yes As System.Windows.Forms.RadioButton
    Friend WithEvents chkUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents btnFileName As System.Windows.Forms.Button
    Friend WithEvents lblMask As System.Windows.Forms.Label
    Friend WithEvents tbMask As System.Windows.Forms.TextBox
    Friend WithEvents chkSubDir As System.Windows.Forms.CheckBox
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents btnPath_Save As System.Windows.Forms.Button
    Friend WithEvents tbPath_Save As System.Windows.Forms.TextBox
    Friend WithEvents btnPath_Source As System.Windows.Forms.Button
    Friend WithEvents tbPath_Source As System.Windows.Forms.TextBox
    Friend WithEvents lblPath_Source As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnListFiles As System.Windows.Forms.Button

End Class
