<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_VerkDbLogin
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.CMD_Cancel = New System.Windows.Forms.Button
        Me.CMD_OK = New System.Windows.Forms.Button
        Me.TXT_DbLogLevel = New System.Windows.Forms.TextBox
        Me.TXT_ODBCDbName = New System.Windows.Forms.TextBox
        Me.TXT_HMapVerkDB_UserPwd = New System.Windows.Forms.TextBox
        Me.TXT_HMapVerkDB_UserName = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(4, 2)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(85, 18)
        Me.Label16.TabIndex = 39
        Me.Label16.Text = "Benutzername:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 18)
        Me.Label1.TabIndex = 41
        Me.Label1.Text = "Kennwort:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(4, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 18)
        Me.Label2.TabIndex = 44
        Me.Label2.Text = "MetaDB:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 78)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 18)
        Me.Label3.TabIndex = 46
        Me.Label3.Text = "LogLevel:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMD_Cancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Cancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Cancel.Location = New System.Drawing.Point(7, 104)
        Me.CMD_Cancel.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.Size = New System.Drawing.Size(141, 22)
        Me.CMD_Cancel.TabIndex = 49
        Me.CMD_Cancel.Text = "Abbruch"
        Me.CMD_Cancel.UseVisualStyleBackColor = True
        '
        'CMD_OK
        '
        Me.CMD_OK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CMD_OK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_OK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_OK.Location = New System.Drawing.Point(150, 104)
        Me.CMD_OK.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.Size = New System.Drawing.Size(299, 22)
        Me.CMD_OK.TabIndex = 48
        Me.CMD_OK.Text = "OK"
        Me.CMD_OK.UseVisualStyleBackColor = True
        '
        'TXT_DbLogLevel
        '
        Me.TXT_DbLogLevel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_DbLogLevel.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "HMapVerkDB_LogLevelStr", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_DbLogLevel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_DbLogLevel.Location = New System.Drawing.Point(95, 78)
        Me.TXT_DbLogLevel.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_DbLogLevel.Name = "TXT_DbLogLevel"
        Me.TXT_DbLogLevel.Size = New System.Drawing.Size(53, 21)
        Me.TXT_DbLogLevel.TabIndex = 47
        Me.TXT_DbLogLevel.Text = My.MySettings.Default.HMapVerkDB_LogLevelStr
        '
        'TXT_ODBCDbName
        '
        Me.TXT_ODBCDbName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_ODBCDbName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_ODBCDbName.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "HMapVerkDB_ODBCDbName", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_ODBCDbName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_ODBCDbName.Location = New System.Drawing.Point(95, 56)
        Me.TXT_ODBCDbName.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_ODBCDbName.Name = "TXT_ODBCDbName"
        Me.TXT_ODBCDbName.Size = New System.Drawing.Size(354, 21)
        Me.TXT_ODBCDbName.TabIndex = 45
        Me.TXT_ODBCDbName.Text = My.MySettings.Default.HMapVerkDB_ODBCDbName
        '
        'TXT_HMapVerkDB_UserPwd
        '
        Me.TXT_HMapVerkDB_UserPwd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_HMapVerkDB_UserPwd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_HMapVerkDB_UserPwd.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "HMapVerkDB_UserName2", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_HMapVerkDB_UserPwd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_HMapVerkDB_UserPwd.Location = New System.Drawing.Point(95, 24)
        Me.TXT_HMapVerkDB_UserPwd.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_HMapVerkDB_UserPwd.Name = "TXT_HMapVerkDB_UserPwd"
        Me.TXT_HMapVerkDB_UserPwd.Size = New System.Drawing.Size(354, 21)
        Me.TXT_HMapVerkDB_UserPwd.TabIndex = 42
        Me.TXT_HMapVerkDB_UserPwd.Text = My.MySettings.Default.HMapVerkDB_UserName2
        Me.TXT_HMapVerkDB_UserPwd.UseSystemPasswordChar = True
        '
        'TXT_HMapVerkDB_UserName
        '
        Me.TXT_HMapVerkDB_UserName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_HMapVerkDB_UserName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_HMapVerkDB_UserName.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "HMapVerkDB_UserName", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_HMapVerkDB_UserName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_HMapVerkDB_UserName.Location = New System.Drawing.Point(95, 2)
        Me.TXT_HMapVerkDB_UserName.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_HMapVerkDB_UserName.Name = "TXT_HMapVerkDB_UserName"
        Me.TXT_HMapVerkDB_UserName.Size = New System.Drawing.Size(354, 21)
        Me.TXT_HMapVerkDB_UserName.TabIndex = 40
        Me.TXT_HMapVerkDB_UserName.Text = My.MySettings.Default.HMapVerkDB_UserName
        '
        'F_VerkDbLogin
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(454, 132)
        Me.Controls.Add(Me.CMD_Cancel)
        Me.Controls.Add(Me.CMD_OK)
        Me.Controls.Add(Me.TXT_DbLogLevel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TXT_ODBCDbName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TXT_HMapVerkDB_UserPwd)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TXT_HMapVerkDB_UserName)
        Me.Controls.Add(Me.Label16)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimumSize = New System.Drawing.Size(310, 156)
        Me.Name = "F_VerkDbLogin"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Verkehr-DbLogin"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TXT_HMapVerkDB_UserName As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents TXT_HMapVerkDB_UserPwd As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TXT_ODBCDbName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TXT_DbLogLevel As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
    Friend WithEvents CMD_OK As System.Windows.Forms.Button
End Class
