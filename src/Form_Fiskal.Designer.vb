<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Fiskal
    Inherits JK_Bibliotekax_3_5.Form_Pusta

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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Fiskal))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Panel111 = New System.Windows.Forms.Panel
        Me.Label_kolejne = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip
        Me.TSB_Wykonaj = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.TSB_S_zeruj = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.TSB_S = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.TSB_F = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.TSB_I_PA = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.TSB_I_FZ = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.TSB_C = New System.Windows.Forms.ToolStripButton
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel111.SuspendLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.ClientSize = New System.Drawing.Size(0, 0)
        Me._Form_Opcje.Location = New System.Drawing.Point(-32000, -32000)
        Me._Form_Opcje.WindowState = System.Windows.Forms.FormWindowState.Minimized
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.InsetDouble
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel111, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(12, 12)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(636, 74)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'Panel111
        '
        Me.Panel111.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Panel111.Controls.Add(Me.Label_kolejne)
        Me.Panel111.Controls.Add(Me.Label4)
        Me.Panel111.Controls.Add(Me.NumericUpDown1)
        Me.Panel111.Location = New System.Drawing.Point(3, 3)
        Me.Panel111.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel111.MaximumSize = New System.Drawing.Size(0, 200)
        Me.Panel111.MinimumSize = New System.Drawing.Size(0, 25)
        Me.Panel111.Name = "Panel111"
        Me.Panel111.Size = New System.Drawing.Size(630, 40)
        Me.Panel111.TabIndex = 2
        '
        'Label_kolejne
        '
        Me.Label_kolejne.Location = New System.Drawing.Point(225, 10)
        Me.Label_kolejne.Name = "Label_kolejne"
        Me.Label_kolejne.Size = New System.Drawing.Size(203, 13)
        Me.Label_kolejne.TabIndex = 27
        Me.Label_kolejne.Text = "kojejne drukowanie za"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(31, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 13)
        Me.Label4.TabIndex = 26
        Me.Label4.Text = "Sprawdzaj co [s]"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(139, 8)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(68, 20)
        Me.NumericUpDown1.TabIndex = 25
        Me.NumericUpDown1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumericUpDown1.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ToolStrip2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 46)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(630, 25)
        Me.Panel1.TabIndex = 6
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSB_Wykonaj, Me.ToolStripSeparator1, Me.TSB_S_zeruj, Me.ToolStripSeparator4, Me.TSB_S, Me.ToolStripSeparator3, Me.TSB_F, Me.ToolStripSeparator6, Me.TSB_I_PA, Me.ToolStripSeparator8, Me.TSB_I_FZ, Me.ToolStripSeparator2, Me.TSB_C})
        Me.ToolStrip2.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ToolStrip2.Size = New System.Drawing.Size(630, 25)
        Me.ToolStrip2.TabIndex = 7
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'TSB_Wykonaj
        '
        Me.TSB_Wykonaj.Image = CType(resources.GetObject("TSB_Wykonaj.Image"), System.Drawing.Image)
        Me.TSB_Wykonaj.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSB_Wykonaj.Name = "TSB_Wykonaj"
        Me.TSB_Wykonaj.Size = New System.Drawing.Size(97, 20)
        Me.TSB_Wykonaj.Text = "Wykonaj teraz"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 23)
        '
        'TSB_S_zeruj
        '
        Me.TSB_S_zeruj.CheckOnClick = True
        Me.TSB_S_zeruj.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSB_S_zeruj.Name = "TSB_S_zeruj"
        Me.TSB_S_zeruj.Size = New System.Drawing.Size(74, 17)
        Me.TSB_S_zeruj.Text = "zeruj st. mag"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 23)
        '
        'TSB_S
        '
        Me.TSB_S.CheckOnClick = True
        Me.TSB_S.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSB_S.Name = "TSB_S"
        Me.TSB_S.Size = New System.Drawing.Size(104, 17)
        Me.TSB_S.Text = "stany magazynowe"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 23)
        '
        'TSB_F
        '
        Me.TSB_F.CheckOnClick = True
        Me.TSB_F.Image = CType(resources.GetObject("TSB_F.Image"), System.Drawing.Image)
        Me.TSB_F.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSB_F.Name = "TSB_F"
        Me.TSB_F.Size = New System.Drawing.Size(69, 20)
        Me.TSB_F.Text = "Fiskalizuj"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 23)
        '
        'TSB_I_PA
        '
        Me.TSB_I_PA.CheckOnClick = True
        Me.TSB_I_PA.Image = My.Resources.Resources.PA_do_16x16
        Me.TSB_I_PA.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSB_I_PA.Name = "TSB_I_PA"
        Me.TSB_I_PA.Size = New System.Drawing.Size(73, 20)
        Me.TSB_I_PA.Text = "import PA"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 23)
        '
        'TSB_I_FZ
        '
        Me.TSB_I_FZ.CheckOnClick = True
        Me.TSB_I_FZ.Image = My.Resources.Resources.FZ_do_16x16
        Me.TSB_I_FZ.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSB_I_FZ.Name = "TSB_I_FZ"
        Me.TSB_I_FZ.Size = New System.Drawing.Size(81, 20)
        Me.TSB_I_FZ.Text = "importuj FZ"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 23)
        '
        'TSB_C
        '
        Me.TSB_C.Checked = True
        Me.TSB_C.CheckOnClick = True
        Me.TSB_C.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TSB_C.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TSB_C.Image = CType(resources.GetObject("TSB_C.Image"), System.Drawing.Image)
        Me.TSB_C.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSB_C.Name = "TSB_C"
        Me.TSB_C.Size = New System.Drawing.Size(62, 20)
        Me.TSB_C.Text = "Czuwaj"
        Me.TSB_C.ToolTipText = "Włącz / wyłącz czuwanie"
        '
        'Timer4
        '
        Me.Timer4.Enabled = True
        Me.Timer4.Interval = 1000
        '
        'Form_Fiskal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(660, 118)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(668, 152)
        Me.MinimumSize = New System.Drawing.Size(668, 152)
        Me.Name = "Form_Fiskal"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Fiskalizator 2"
        Me.Controls.SetChildIndex(Me.TableLayoutPanel1, 0)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel111.ResumeLayout(False)
        Me.Panel111.PerformLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents TSB_F As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSB_C As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSB_I_PA As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSB_I_FZ As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSB_Wykonaj As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel111 As System.Windows.Forms.Panel
    Friend WithEvents Label_kolejne As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSB_S As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSB_S_zeruj As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
End Class
