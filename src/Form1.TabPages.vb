' Builds six documentation tabs at run time and appends them to TabControl1, each holding a
' full-page TableLayoutPanel that other code can fill with content. Every method follows the same
' steps: create a TabPage in a form field, style it, add it to the tab control, then create a
' one-column, two-row panel that fills the page and add it to that page. TabPages.Add appends, so
' the order in which these methods are called decides the order of the tabs. Calling a method
' twice replaces the field with a new page, while the earlier page stays in the tab control.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "フォームデザイナーで定義したoverrides"
    ''' <summary>
    ''' Declared WithEvents so that any method with a Handles clause on this grid stays attached to
    ''' whatever DataGridView is assigned to this field.
    ''' </summary>
    Private WithEvents hyoukouji As System.Windows.Forms.DataGridView

#End Region


#Region "タブページ作成"

    ''' <summary>
    ''' The page and its panel are kept in TabPage9 and TableLayoutPanel10, so other code reaches
    ''' this tab's content through those fields rather than through the tab control.
    ''' </summary>
    Private Sub tabsalv()
        '新しいタブページを作成
        TabPage9 = New System.Windows.Forms.TabPage()

        'プロパティの設定
        With Me.TabPage9
            .Name = "TabPage9"
            .Text = "発生材関係資料"
            .BackColor = System.Drawing.Color.White
            .ForeColor = System.Drawing.Color.Black
            .BorderStyle = BorderStyle.None
        End With

        '作成されたタブページをＴａｂＣｏｎｔｒｏｌに追加
        Me.TabControl1.TabPages.Add(Me.TabPage9)

        'TableLayoutPanel を作成
        TableLayoutPanel10 = New TableLayoutPanel()
        With Me.TableLayoutPanel10
            ' Only two rows are declared, but because GrowStyle is AddRows the panel adds a row
            ' when a control is added after both cells are full. For example, a third control
            ' lands in a new row with index 2 instead of causing an exception.
            .RowCount = 2
            .ColumnCount = 1
            ' Dock Fill stretches the panel over the whole page, so the LightYellow panel colour
            ' is what shows, not the page's white background.
            .Dock = System.Windows.Forms.DockStyle.Fill
            .BackColor = System.Drawing.Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            '罫線の表示
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            ' Because the panel is sized to the page, AutoScroll is what lets content taller than
            ' the visible page be reached by scrolling.
            .AutoScroll = True
        End With
        'TabPage9にTableLayoutPanelを追加する
        Me.TabPage9.Controls.Add(TableLayoutPanel10)
    End Sub

    ''' <summary>
    ''' Same construction as tabsalv, storing into TabPage10 and TableLayoutPanel11.
    ''' </summary>
    Private Sub tabmain()
        '新しいタブページを作成
        TabPage10 = New System.Windows.Forms.TabPage()

        'プロパティの設定
        With Me.TabPage10
            ' The Name string matches the field name, so a key lookup such as
            ' TabControl1.TabPages("TabPage10") finds this page.
            .Name = "TabPage10"
            .Text = "保全に関する資料"
            .BackColor = System.Drawing.Color.White
            .ForeColor = System.Drawing.Color.Black
            .BorderStyle = BorderStyle.None
        End With

        '作成されたタブページをＴａｂＣｏｎｔｒｏｌに追加
        Me.TabControl1.TabPages.Add(Me.TabPage10)

        'TableLayoutPanel を作成
        TableLayoutPanel11 = New TableLayoutPanel()
        With Me.TableLayoutPanel11
            .RowCount = 2
            .ColumnCount = 1
            .Dock = System.Windows.Forms.DockStyle.Fill
            .BackColor = System.Drawing.Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            '罫線の表示
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        'TabPage10にTableLayoutPanelを追加する
        Me.TabPage10.Controls.Add(TableLayoutPanel11)
    End Sub

    ''' <summary>
    ''' Same pattern, producing TabPage11 with TableLayoutPanel12.
    ''' </summary>
    Private Sub taboth()
        '新しいタブページを作成
        TabPage11 = New System.Windows.Forms.TabPage()

        'プロパティの設定
        With Me.TabPage11
            .Name = "TabPage11"
            .Text = "その他資料"
            .BackColor = System.Drawing.Color.White
            .ForeColor = System.Drawing.Color.Black
            .BorderStyle = BorderStyle.None
        End With

        '作成されたタブページをＴａｂＣｏｎｔｒｏｌに追加
        Me.TabControl1.TabPages.Add(Me.TabPage11)

        'TableLayoutPanel を作成
        TableLayoutPanel12 = New TableLayoutPanel()
        With Me.TableLayoutPanel12
            .RowCount = 2
            .ColumnCount = 1
            .Dock = System.Windows.Forms.DockStyle.Fill
            .BackColor = System.Drawing.Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            '罫線の表示
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        'TabPage11にTableLayoutPanelを追加する
        Me.TabPage11.Controls.Add(TableLayoutPanel12)
    End Sub

    ''' <summary>
    ''' Same pattern for TabPage1 and TableLayoutPanel2. In every method the panel's field number is
    ''' one higher than the page's, so pair them by this code, not by matching numbers.
    ''' </summary>
    Private Sub tabindd()
        '新しいタブページを作成
        TabPage1 = New System.Windows.Forms.TabPage()

        'プロパティの設定
        With Me.TabPage1
            .Name = "TabPage1"
            .Text = "業務情報"
            .BackColor = System.Drawing.Color.White
            .ForeColor = System.Drawing.Color.Black
            .BorderStyle = BorderStyle.None
        End With

        '作成されたタブページをＴａｂＣｏｎｔｒｏｌに追加
        Me.TabControl1.TabPages.Add(Me.TabPage1)

        'TableLayoutPanel を作成
        TableLayoutPanel2 = New TableLayoutPanel()
        With Me.TableLayoutPanel2
            .RowCount = 2
            .ColumnCount = 1
            .Dock = System.Windows.Forms.DockStyle.Fill
            .BackColor = System.Drawing.Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            '罫線の表示
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        'TabPage1にTableLayoutPanelを追加する
        Me.TabPage1.Controls.Add(TableLayoutPanel2)
    End Sub

    ''' <summary>
    ''' Same pattern for TabPage2 with TableLayoutPanel3.
    ''' </summary>
    Private Sub tabdra()
        '新しいタブページを作成
        TabPage2 = New System.Windows.Forms.TabPage()

        'プロパティの設定
        With Me.TabPage2
            .Name = "TabPage2"
            .Text = "図面"
            .BackColor = System.Drawing.Color.White
            .ForeColor = System.Drawing.Color.Black
            .BorderStyle = BorderStyle.None
        End With

        '作成されたタブページをＴａｂＣｏｎｔｒｏｌに追加
        Me.TabControl1.TabPages.Add(Me.TabPage2)

        'TableLayoutPanel を作成
        TableLayoutPanel3 = New TableLayoutPanel()
        With Me.TableLayoutPanel3
            .RowCount = 2
            .ColumnCount = 1
            .Dock = System.Windows.Forms.DockStyle.Fill
            .BackColor = System.Drawing.Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            '罫線の表示
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        'TabPage2にTableLayoutPanelを追加する
        Me.TabPage2.Controls.Add(TableLayoutPanel3)
    End Sub

    ''' <summary>
    ''' Same pattern for TabPage3 with TableLayoutPanel4, the last of the six builders.
    ''' </summary>
    Private Sub tabrepo()
        '新しいタブページを作成
        TabPage3 = New System.Windows.Forms.TabPage()

        'プロパティの設定
        With Me.TabPage3
            .Name = "TabPage3"
            .Text = "資料"
            .BackColor = System.Drawing.Color.White
            .ForeColor = System.Drawing.Color.Black
            .BorderStyle = BorderStyle.None
        End With

        '作成されたタブページをＴａｂＣｏｎｔｒｏｌに追加
        Me.TabControl1.TabPages.Add(Me.TabPage3)

        'TableLayoutPanel を作成
        TableLayoutPanel4 = New TableLayoutPanel()
        ' Each page needs its own panel instance, because a control can have only one parent, and
        ' adding one panel to a second page would move it off the first.
        With Me.TableLayoutPanel4
            .RowCount = 2
            .ColumnCount = 1
            .Dock = System.Windows.Forms.DockStyle.Fill
            .BackColor = System.Drawing.Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            '罫線の表示
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        'TabPage3にTableLayoutPanelを追加する
        Me.TabPage3.Controls.Add(TableLayoutPanel4)
    End Sub

#End Region

End Class
