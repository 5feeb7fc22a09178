<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form3
    Inherits System.Windows.Forms.Form

    ' 詳細情報の表。列 0 と 1 は項目名を一文字目と残りに分けて表示し、列 2 に値を表示する。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font(Me.Font.FontFamily, 12.0!)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(584, 40)
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToResizeRows = False
        Me.DataGridView2.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DataGridView2.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView2.ColumnCount = 3
        Me.DataGridView2.ColumnHeadersVisible = False
        Me.DataGridView2.Columns(0).DefaultCellStyle.BackColor = System.Drawing.Color.LightCyan
        Me.DataGridView2.Columns(0).DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightCyan
        Me.DataGridView2.Columns(0).DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
        Me.DataGridView2.Columns(0).Width = 24
        Me.DataGridView2.Columns(1).DefaultCellStyle.BackColor = System.Drawing.Color.LightCyan
        Me.DataGridView2.Columns(1).DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightCyan
        Me.DataGridView2.Columns(1).DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
        Me.DataGridView2.Columns(1).Width = 200
        Me.DataGridView2.Columns(2).AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridView2.Columns(2).DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True
        Me.DataGridView2.Columns(2).DefaultCellStyle.SelectionBackColor = System.Drawing.Color.White
        Me.DataGridView2.Columns(2).DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
        Me.DataGridView2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView2.GridColor = System.Drawing.Color.Black
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.ReadOnly = True
        Me.DataGridView2.RowHeadersVisible = False
        '
        'Form3
        '
        Me.ClientSize = New System.Drawing.Size(584, 361)
        Me.Controls.Add(Me.DataGridView2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "Form3"
        Me.Text = "詳細情報"
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
End Class
