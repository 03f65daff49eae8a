<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompany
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
        Dim GridEXLayout1 As Janus.Windows.GridEX.GridEXLayout = New Janus.Windows.GridEX.GridEXLayout
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCompany))
        Me.Button1 = New System.Windows.Forms.Button
        Me.grd_Detail = New Janus.Windows.GridEX.GridEX
        Me.Button2 = New System.Windows.Forms.Button
        CType(Me.grd_Detail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(170, 407)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(93, 33)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "ส่งข้อมูล"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'grd_Detail
        '
        Me.grd_Detail.AlternatingRowFormatStyle.BackColor = System.Drawing.Color.Empty
        Me.grd_Detail.BackColor = System.Drawing.Color.Honeydew
        Me.grd_Detail.BorderStyle = Janus.Windows.GridEX.BorderStyle.Flat
        Me.grd_Detail.ColumnAutoResize = True
        Me.grd_Detail.ControlStyle.ButtonAppearance = Janus.Windows.GridEX.ButtonAppearance.Skype
        Me.grd_Detail.ControlStyle.ControlColor = System.Drawing.Color.SteelBlue
        Me.grd_Detail.ControlStyle.ControlTextColor = System.Drawing.Color.WhiteSmoke
        Me.grd_Detail.ControlStyle.HoverBaseColor = System.Drawing.Color.Yellow
        Me.grd_Detail.ControlStyle.ScrollBarColor = System.Drawing.Color.LightSteelBlue
        Me.grd_Detail.Cursor = System.Windows.Forms.Cursors.Default
        GridEXLayout1.LayoutString = resources.GetString("GridEXLayout1.LayoutString")
        Me.grd_Detail.DesignTimeLayout = GridEXLayout1
        Me.grd_Detail.EditorsControlStyle.ButtonAppearance = Janus.Windows.GridEX.ButtonAppearance.Standard
        Me.grd_Detail.EmptyRows = True
        Me.grd_Detail.FlatBorderColor = System.Drawing.Color.Empty
        Me.grd_Detail.FlatBorderInHeaders = False
        Me.grd_Detail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.grd_Detail.GridLineColor = System.Drawing.Color.Goldenrod
        Me.grd_Detail.GridLineStyle = Janus.Windows.GridEX.GridLineStyle.Dashed
        Me.grd_Detail.GroupByBoxVisible = False
        Me.grd_Detail.GroupRowFormatStyle.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.grd_Detail.HasEditorsControlStyle = True
        Me.grd_Detail.HeaderFormatStyle.Appearance = Janus.Windows.GridEX.Appearance.Flat
        Me.grd_Detail.HeaderFormatStyle.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.grd_Detail.HeaderFormatStyle.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.grd_Detail.Location = New System.Drawing.Point(8, 6)
        Me.grd_Detail.Name = "grd_Detail"
        Me.grd_Detail.RecordNavigator = True
        Me.grd_Detail.RowFormatStyle.BackColor = System.Drawing.Color.MintCream
        Me.grd_Detail.ScrollBars = Janus.Windows.GridEX.ScrollBars.Both
        Me.grd_Detail.SelectedFormatStyle.Blend = 0
        Me.grd_Detail.Size = New System.Drawing.Size(354, 390)
        Me.grd_Detail.TabIndex = 326
        Me.grd_Detail.ThemedAreas = Janus.Windows.GridEX.ThemedArea.None
        '
        'Button2
        '
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button2.Location = New System.Drawing.Point(269, 407)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(93, 33)
        Me.Button2.TabIndex = 327
        Me.Button2.Text = "ปิด"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'frmCompany
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Linen
        Me.ClientSize = New System.Drawing.Size(374, 452)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.grd_Detail)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCompany"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ส่งข้อมูล"
        CType(Me.grd_Detail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents grd_Detail As Janus.Windows.GridEX.GridEX
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
