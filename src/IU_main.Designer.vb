<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IU_main
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IU_main))
        Me.TB_info = New System.Windows.Forms.TextBox()
        Me.LB_version = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.T_Fermeture = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LB_fermeture = New System.Windows.Forms.Label()
        Me.PB_logo = New System.Windows.Forms.PictureBox()
        Me.BT_close = New GLPIToolBox_Updater.Control_CButton()
        Me.BT_installer = New GLPIToolBox_Updater.Control_CButton()
        CType(Me.PB_logo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TB_info
        '
        Me.TB_info.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.TB_info.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TB_info.Location = New System.Drawing.Point(1, 84)
        Me.TB_info.Multiline = True
        Me.TB_info.Name = "TB_info"
        Me.TB_info.ReadOnly = True
        Me.TB_info.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TB_info.Size = New System.Drawing.Size(766, 252)
        Me.TB_info.TabIndex = 66
        Me.TB_info.Tag = ""
        '
        'LB_version
        '
        Me.LB_version.BackColor = System.Drawing.Color.Transparent
        Me.LB_version.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LB_version.Location = New System.Drawing.Point(185, 47)
        Me.LB_version.Name = "LB_version"
        Me.LB_version.Size = New System.Drawing.Size(353, 24)
        Me.LB_version.TabIndex = 68
        Me.LB_version.Tag = "Citation"
        Me.LB_version.Text = "version"
        Me.LB_version.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Comic Sans MS", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label1.Location = New System.Drawing.Point(181, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(359, 38)
        Me.Label1.TabIndex = 69
        Me.Label1.Tag = "Titre1"
        Me.Label1.Text = "GLPIToolBox Updater"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'T_Fermeture
        '
        Me.T_Fermeture.Interval = 1000
        '
        'LB_fermeture
        '
        Me.LB_fermeture.AutoSize = True
        Me.LB_fermeture.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LB_fermeture.Location = New System.Drawing.Point(544, 65)
        Me.LB_fermeture.Name = "LB_fermeture"
        Me.LB_fermeture.Size = New System.Drawing.Size(159, 13)
        Me.LB_fermeture.TabIndex = 70
        Me.LB_fermeture.Tag = "Citation"
        Me.LB_fermeture.Text = "Fermeture dans 10 seconde(s)..."
        '
        'PB_logo
        '
        Me.PB_logo.Image = My.Resources.Resources.logo
        Me.PB_logo.Location = New System.Drawing.Point(1, 2)
        Me.PB_logo.Name = "PB_logo"
        Me.PB_logo.Size = New System.Drawing.Size(174, 76)
        Me.PB_logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PB_logo.TabIndex = 67
        Me.PB_logo.TabStop = False
        '
        'BT_close
        '
        Me.BT_close.BackColor = System.Drawing.SystemColors.Window
        Me.BT_close.Button_BorderColor = System.Drawing.Color.PaleVioletRed
        Me.BT_close.Button_BorderRadius = 1
        Me.BT_close.Button_BorderSize = 1
        Me.BT_close.FlatAppearance.BorderSize = 0
        Me.BT_close.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BT_close.ForeColor = System.Drawing.Color.Black
        Me.BT_close.Image = My.Resources.Resources.annuler_erreur_32
        Me.BT_close.Location = New System.Drawing.Point(725, 0)
        Me.BT_close.Margin = New System.Windows.Forms.Padding(4)
        Me.BT_close.Name = "BT_close"
        Me.BT_close.Size = New System.Drawing.Size(42, 42)
        Me.BT_close.TabIndex = 71
        Me.BT_close.UseVisualStyleBackColor = False
        '
        'BT_installer
        '
        Me.BT_installer.BackColor = System.Drawing.SystemColors.Window
        Me.BT_installer.Button_BorderColor = System.Drawing.Color.PaleVioletRed
        Me.BT_installer.Button_BorderRadius = 1
        Me.BT_installer.Button_BorderSize = 1
        Me.BT_installer.FlatAppearance.BorderSize = 0
        Me.BT_installer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BT_installer.ForeColor = System.Drawing.Color.Black
        Me.BT_installer.Location = New System.Drawing.Point(547, 25)
        Me.BT_installer.Margin = New System.Windows.Forms.Padding(4)
        Me.BT_installer.Name = "BT_installer"
        Me.BT_installer.Size = New System.Drawing.Size(146, 36)
        Me.BT_installer.TabIndex = 0
        Me.BT_installer.Text = "Lancer l'installation"
        Me.BT_installer.UseVisualStyleBackColor = False
        '
        'IU_main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(767, 337)
        Me.Controls.Add(Me.BT_close)
        Me.Controls.Add(Me.LB_fermeture)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LB_version)
        Me.Controls.Add(Me.PB_logo)
        Me.Controls.Add(Me.TB_info)
        Me.Controls.Add(Me.BT_installer)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "IU_main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GLPIToolBox Updater"
        CType(Me.PB_logo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BT_installer As Control_CButton
    Friend WithEvents TB_info As TextBox
    Friend WithEvents PB_logo As PictureBox
    Friend WithEvents LB_version As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents T_Fermeture As Timer
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents LB_fermeture As Label
    Friend WithEvents BT_close As Control_CButton
End Class
