' Reads the construction index XML file named by openfile and builds the form's summary display
' from it: a heading label and a three-column grid with project, client, contractor, facility,
' software and reserve entries. Most sections take their values from the first matching element
' anywhere in the document and show "-" when a value is absent. Repeatable entries get their own
' numbered rows. The client code becomes "code ： name" through codechenge, which exchanges data
' with this method through the codefile, beforcode and aftercode fields. After the grid is placed,
' each subfolder index named in the basic information and found on disk is loaded by its own
' method, in a fixed order.
Imports System.IO
Imports System.Xml

Partial Public Class Form1
    Inherits Form

    Private Sub indcload()
        ' Every statement that raises an error is skipped and execution goes on with the next one.
        ' A missing file, a missing section or an unparsable number therefore does not stop the
        ' method, and the grid keeps whatever rows were already added.
        On Error Resume Next
        Dim doc As New XmlDocument()
        doc.Load(openfile)
        ' GetElementsByTagName searches the whole document at any depth. Each list below is used
        ' only through its first element, except the 予備 list, whose every element becomes a row.
        Dim gyoukeis As XmlNodeList = doc.GetElementsByTagName("基礎情報")
        Dim kouji As XmlNodeList = doc.GetElementsByTagName("工事情報")
        Dim hatchuusya As XmlNodeList = doc.GetElementsByTagName("発注者情報")
        Dim ukeoi As XmlNodeList = doc.GetElementsByTagName("請負者情報")
        Dim sisetuM As XmlNodeList = doc.GetElementsByTagName("施設情報")
        Dim software As XmlNodeList = doc.GetElementsByTagName("ソフトウェア情報")
        Dim yobi As XmlNodeList = doc.GetElementsByTagName("予備")
        Dim konamenode As String
        ' A child is checked with SelectNodes before Item is read because Item returns Nothing for
        ' an absent child, and reading InnerText from it would then fail; the same pattern repeats
        ' throughout.
        If kouji(0).SelectNodes("工事名称").Count <> 0 Then
            TextBox1.Text = kouji(0).Item("工事名称").InnerText
        Else
        End If
        Dim madianobangou As String
        Dim madiasokumaisuu As String
        If gyoukeis(0).SelectNodes("メディア番号").Count <> 0 Then
            madianobangou = gyoukeis(0)("メディア番号").InnerText
        Else
            madianobangou = ""
        End If
        If gyoukeis(0).SelectNodes("メディア総枚数").Count <> 0 Then
            madiasokumaisuu = gyoukeis(0)("メディア総枚数").InnerText
        Else
            madiasokumaisuu = ""
        End If
        ' The media field shows "number/total" only when both are present, so 1 and 3 give "1/3".
        ' If either is missing, TextBox2 is left unchanged.
        If madianobangou = "" Or madiasokumaisuu = "" Then
        Else
            TextBox2.Text = madianobangou + "/" + madiasokumaisuu
        End If

        '工事情報
        conname = New Label()
        With conname
            ' Dock Fill makes the label take the whole cell it is placed in, which overrides this
            ' Size.
            .Size = New Size(480, 100)
            .Text = "工事名称："
            .Font = New Font(15, 15)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        If kouji(0).SelectNodes("工事名称").Count <> 0 Then
            konamenode = kouji(0).Item("工事名称").InnerText
            conname.Text = "工事名称：" + konamenode
        Else
            conname.Text = "工事名称："
        End If
        ' The label goes into TableLayoutPanel2 now, and the grid is added only after all of its
        ' rows are built.
        TableLayoutPanel2.Controls.Add(conname)

        ' A new grid is created on each load. Column 0 holds the first character of each label and
        ' column 1 the rest, so "工" and "事番号" read together as 工事番号. The value sits in column 2,
        ' which fills the remaining width.
        hyoukouji = New DataGridView()
        With hyoukouji
            .ColumnCount = 3
            .Anchor = AnchorStyles.Top
            ' With headers hidden and row adding, deleting and resizing turned off, users cannot
            ' change the grid's shape.
            .ColumnHeadersVisible = False
            .RowHeadersVisible = False
            .BackgroundColor = Color.LightYellow
            .BorderStyle = BorderStyle.None
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .Dock = DockStyle.Top
            .GridColor = Color.Black
            .CurrentCell = Nothing
            .Margin = New Padding(30, 20, 50, 10)
            .Columns(0).DefaultCellStyle.BackColor = Color.LightCyan
            .Columns(0).DefaultCellStyle.SelectionBackColor = Color.LightCyan
            .Columns(0).DefaultCellStyle.SelectionForeColor = Color.Black
            ' At 13 pixels the first column fits one character. Building sub-rows leave it empty,
            ' so their labels look indented under the building heading.
            .Columns(0).Width = 13
            .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(1).DefaultCellStyle.BackColor = Color.LightCyan
            .Columns(1).DefaultCellStyle.SelectionBackColor = Color.LightCyan
            .Columns(1).DefaultCellStyle.SelectionForeColor = Color.Black
            .Columns(1).Width = 200
            .Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ' Wrapping in the value column, together with DisplayedCells row sizing below, lets
            ' long values take taller rows.
            .Columns(2).DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .Columns(2).DefaultCellStyle.SelectionBackColor = Color.White
            .Columns(2).DefaultCellStyle.SelectionForeColor = Color.Black
            ' Copying to the clipboard takes cell text without header text.
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
        End With
        ' datagrid is a second reference to the same grid and is passed to the row-colouring
        ' helpers yellow, lightyellow and orenge.
        Dim datagrid As DataGridView = hyoukouji
        With hyoukouji
            .Rows.Add("工", "事情報", "")
            ' The first heading row is coloured here directly. Later section headings call yellow
            ' right after they are added instead.
            .Rows(0).DefaultCellStyle.BackColor = Color.Yellow
            .Rows(0).DefaultCellStyle.SelectionBackColor = Color.Yellow
            .Rows(0).DefaultCellStyle.SelectionForeColor = Color.Black
            .Rows(0).Height = 25
        End With
        ' With no 工事情報 element, placeholder rows keep the same labels as when the section exists.
        If kouji.Count() = 0 Then
            With hyoukouji
                .Rows.Add("工", "事番号", "-")
                .Rows.Add("工", "事名称", "-")
                .Rows.Add("工", "事分野", "-")
                .Rows.Add("工", "事業種", "-")
                .Rows.Add("工", "種", "-")
                .Rows.Add("工", "法型式", "-")
                .Rows.Add("契", "約金額", "")
                .Rows.Add("工", "期開始日", "-")
                .Rows.Add("工", "期終了日", "-")
                .Rows.Add("工", "事内容", "-")
            End With
        Else
            If kouji(0).SelectNodes("工事番号").Count <> 0 Then
                hyoukouji.Rows.Add("工", "事番号", kouji(0).Item("工事番号").InnerText)
            Else
                hyoukouji.Rows.Add("工", "事番号", "-")
            End If
            If kouji(0).SelectNodes("工事名称").Count <> 0 Then
                hyoukouji.Rows.Add("工", "事名称", kouji(0).Item("工事名称").InnerText)
            Else
                hyoukouji.Rows.Add("工", "事名称", "-")
            End If
            If kouji(0).SelectNodes("工事分野").Count <> 0 Then
                hyoukouji.Rows.Add("工", "事分野", kouji(0).Item("工事分野").InnerText)
            Else
                hyoukouji.Rows.Add("工", "事分野", "-")
            End If
            If kouji(0).SelectNodes("工事業種").Count <> 0 Then
                hyoukouji.Rows.Add("工", "事業種", kouji(0).Item("工事業種").InnerText)
            Else
                hyoukouji.Rows.Add("工", "事業種", "-")
            End If
            ' 工種 may repeat, and each occurrence becomes a numbered row, so two elements give 種1
            ' and 種2. With none, a single unnumbered row with an empty value is added.
            If kouji(0).SelectNodes("工種").Count = 0 Then
                With hyoukouji
                    .Rows.Add("工", "種", "")
                End With
            Else
                Dim i As Integer
                ' The For bound is evaluated once, but SelectNodes runs again for each row to
                ' fetch the i-th element.
                For i = 0 To kouji(0).SelectNodes("工種").Count() - 1
                    hyoukouji.Rows.Add("工", "種" + (i + 1).ToString, kouji(0).SelectNodes("工種").Item(i).InnerText)
                Next
            End If
            ' 工法型式 uses the same numbering, such as 法型式1 and 法型式2.
            If kouji(0).SelectNodes("工法型式").Count = 0 Then
                With hyoukouji
                    .Rows.Add("工", "法型式", "")
                End With
            Else
                Dim i As Integer
                For i = 0 To kouji(0).SelectNodes("工法型式").Count() - 1
                    hyoukouji.Rows.Add("工", "法型式" + (i + 1).ToString, kouji(0).SelectNodes("工法型式").Item(i).InnerText)
                Next
            End If
            Dim kingaku_str As String
            Dim kingaku As Decimal
            ' The amount is parsed to Decimal and shown in the current culture's currency format,
            ' so 1500000 gets group separators and the currency symbol.
            If kouji(0).SelectNodes("契約金額").Count <> 0 Then
                kingaku_str = kouji(0).Item("契約金額").InnerText
                ' If the text is not a number, Parse throws. kingaku then keeps 0, and the row
                ' shows zero as currency.
                kingaku = Decimal.Parse(kingaku_str)
                hyoukouji.Rows.Add("契", "約金額", kingaku.ToString("C"))
            Else
                hyoukouji.Rows.Add("契", "約金額", "-")
            End If
            If kouji(0).SelectNodes("工期開始日").Count <> 0 Then
                hyoukouji.Rows.Add("工", "期開始日", kouji(0).Item("工期開始日").InnerText)
            Else
                hyoukouji.Rows.Add("工", "期開始日", "-")
            End If
            If kouji(0).SelectNodes("工期終了日").Count <> 0 Then
                hyoukouji.Rows.Add("工", "期終了日", kouji(0).Item("工期終了日").InnerText)
            Else
                hyoukouji.Rows.Add("工", "期終了日", "-")
            End If
            If kouji(0).SelectNodes("工事内容").Count <> 0 Then
                hyoukouji.Rows.Add("工", "事内容", kouji(0).Item("工事内容").InnerText)
            Else
                hyoukouji.Rows.Add("工", "事内容", "-")
            End If
        End If
        '発注者情報
        hyoukouji.Rows.Add("発", "注者情報", "")
        yellow(datagrid)
        If hatchuusya.Count() = 0 Then
            With hyoukouji
                .Rows.Add("発", "注者コード", "-")
                .Rows.Add("発", "注者名称", "-")
            End With
        Else
            If hatchuusya(0).SelectNodes("発注者コード").Count <> 0 Then
                ' codechenge works through fields. codefile and beforcode are set before the call,
                ' and aftercode is read after it.
                beforcode = hatchuusya(0).Item("発注者コード").InnerText
                ' An empty code is shown as is, with no lookup.
                If beforcode = "" Then
                    hyoukouji.Rows.Add("発", "注者コード", hatchuusya(0).Item("発注者コード").InnerText)
                Else
                    ' The lookup table is the CSV file CODE\INDE_HAC.CSV under FolderName.
                    codefile = FolderName + "\CODE\INDE_HAC.CSV"
                    codechenge()
                    ' When the lookup finds no name, the raw code is shown instead of "code ：
                    ' name".
                    If aftercode = "" Then
                        hyoukouji.Rows.Add("発", "注者コード", hatchuusya(0).Item("発注者コード").InnerText)
                    Else
                        ' Code 12 with a found name gives "12 ： name". The fields are then cleared
                        ' so the next lookup starts empty.
                        hyoukouji.Rows.Add("発", "注者コード", beforcode + " ： " + aftercode)
                        beforcode = ""
                        aftercode = ""
                    End If
                End If
            Else
                hyoukouji.Rows.Add("発", "注者コード", "-")
            End If
            If hatchuusya(0).SelectNodes("発注者名称").Count <> 0 Then
                hyoukouji.Rows.Add("発", "注者名称", hatchuusya(0).Item("発注者名称").InnerText)
            Else
                hyoukouji.Rows.Add("発", "注者名称", "-")
            End If
        End If
        '請負者情報
        hyoukouji.Rows.Add("請", "負者情報", "")
        yellow(datagrid)
        If ukeoi.Count() = 0 Then
            With hyoukouji
                .Rows.Add("請", "負者コード", "-")
                .Rows.Add("請", "負者名称", "-")
            End With
        Else
            If ukeoi(0).SelectNodes("請負者コード").Count <> 0 Then
                ' The contractor code is shown raw, with no lookup.
                hyoukouji.Rows.Add("請", "負者コード", ukeoi(0).Item("請負者コード").InnerText)
            Else
                hyoukouji.Rows.Add("請", "負者コード", "-")
            End If
            If ukeoi(0).SelectNodes("請負者名称").Count <> 0 Then
                hyoukouji.Rows.Add("請", "負者名称", ukeoi(0).Item("請負者名称").InnerText)
            Else
                hyoukouji.Rows.Add("請", "負者名称", "-")
            End If
        End If
        '施設情報
        hyoukouji.Rows.Add("施", "設情報", "")
        yellow(datagrid)
        ' Without 施設情報, the facility rows and one placeholder building block are added. Button3 is
        ' left as it was, and ido and keido are not updated.
        If sisetuM.Count() = 0 Then
            hyoukouji.Rows.Add("施", "設識別コード", "-")
            hyoukouji.Rows.Add("施", "設名称", "-")
            hyoukouji.Rows.Add("施", "設基準点緯度", "-")
            hyoukouji.Rows.Add("施", "設基準点経度", "-")
            hyoukouji.Rows.Add("建", "築物情報", "")
            ' Each building heading is followed by lightyellow and each building sub-row by
            ' orenge, the same order the populated branch below uses.
            Call lightyellow(datagrid)
            hyoukouji.Rows.Add("", "識別コード", "-")
            Call orenge(datagrid)
            hyoukouji.Rows.Add("", "名称", "-")
            Call orenge(datagrid)
            hyoukouji.Rows.Add("", "所在地", "-")
            Call orenge(datagrid)
            hyoukouji.Rows.Add("", "基準点緯度", "-")
            Call orenge(datagrid)
            hyoukouji.Rows.Add("", "基準点経度", "-")
            Call orenge(datagrid)
        Else
            ' These start empty so that a missing coordinate element leaves an empty string rather
            ' than an unassigned one.
            Dim ido_str As String = ""
            Dim keido_str As String = ""
            Dim ido_do As String
            Dim ido_hun As String
            Dim ido_bu As String
            Dim keido_do As String
            Dim keido_hun As String
            Dim keido_bu As String
            If sisetuM(0).SelectNodes("施設識別コード").Count <> 0 Then
                hyoukouji.Rows.Add("施", "設識別コード", sisetuM(0).Item("施設識別コード").InnerText)
            Else
                hyoukouji.Rows.Add("施", "設識別コード", "-")
            End If
            If sisetuM(0).SelectNodes("施設名称").Count <> 0 Then
                hyoukouji.Rows.Add("施", "設名称", sisetuM(0).Item("施設名称").InnerText)
            Else
                hyoukouji.Rows.Add("施", "設名称", "-")
            End If
            If sisetuM(0).SelectNodes("施設基準点緯度").Count <> 0 Then
                hyoukouji.Rows.Add("施", "設基準点緯度", sisetuM(0).Item("施設基準点緯度").InnerText)
                ido_str = sisetuM(0).Item("施設基準点緯度").InnerText
            Else
                hyoukouji.Rows.Add("施", "設基準点緯度", "-")
            End If
            If sisetuM(0).SelectNodes("施設基準点経度").Count <> 0 Then
                hyoukouji.Rows.Add("施", "設基準点経度", sisetuM(0).Item("施設基準点経度").InnerText)
                keido_str = sisetuM(0).Item("施設基準点経度").InnerText
            Else
                hyoukouji.Rows.Add("施", "設基準点経度", "-")
            End If
            ' This converts decimal degrees to a digit string of degrees, minutes and seconds. The
            ' strings are converted to Decimal for the arithmetic, so no binary fraction drops a
            ' minute, and + between strings concatenates. For example, 35.6812 gives 35, then 0.6812×60 = 40.872 gives "40",
            ' then 0.872×60 = 52.32 gives "52", so the result is "354052". Seconds are truncated,
            ' not rounded. The degrees part has no padding, so it is two or three digits.
            keido_do = Int(keido_str)
            keido_bu = Format(Int((CDec(keido_str) - CDec(keido_do)) * 60), "00")
            keido_hun = Format(Int(((CDec(keido_str) - CDec(keido_do)) * 60 - CDec(keido_bu)) * 60), "00")
            ' keido and ido are not locals, so the digit strings stay available after the method
            ' ends. Latitude goes through the same steps below.
            keido = keido_do + keido_bu + keido_hun
            ido_do = Int(ido_str)
            ido_bu = Format(Int((CDec(ido_str) - CDec(ido_do)) * 60), "00")
            ido_hun = Format(Int(((CDec(ido_str) - CDec(ido_do)) * 60 - CDec(ido_bu)) * 60), "00")
            ' Right after this, Button3 is made visible whenever a 施設情報 element exists, even if
            ' either coordinate was missing.
            ido = ido_do + ido_bu + ido_hun
            '地図情報確認
            Button3.Visible = True

            ' Each 建築物情報 becomes a numbered heading, such as 築物情報1, followed by five sub-rows. A
            ' missing child shows "-".
            If sisetuM(0).SelectNodes("建築物情報").Count = 0 Then
                hyoukouji.Rows.Add("建", "築物情報", "")
                Call lightyellow(datagrid)
                hyoukouji.Rows.Add("", "識別コード", "-")
                Call orenge(datagrid)
                hyoukouji.Rows.Add("", "名称", "-")
                Call orenge(datagrid)
                hyoukouji.Rows.Add("", "所在地", "-")
                Call orenge(datagrid)
                hyoukouji.Rows.Add("", "基準点緯度", "-")
                Call orenge(datagrid)
                hyoukouji.Rows.Add("", "基準点経度", "-")
                Call orenge(datagrid)
            Else
                Dim i As Integer
                For i = 0 To sisetuM(0).SelectNodes("建築物情報").Count() - 1
                    hyoukouji.Rows.Add("建", "築物情報" + (i + 1).ToString, "")
                    Call lightyellow(datagrid)
                    ' Item(i) picks the i-th building. Within it, SelectSingleNode returns only
                    ' the first matching child, so any further duplicates are not shown.
                    If sisetuM(0).SelectNodes("建築物情報").Item(i).SelectNodes("建築物識別コード").Count <> 0 Then
                        hyoukouji.Rows.Add("", "識別コード", sisetuM(0).SelectNodes("建築物情報").Item(i).SelectSingleNode("建築物識別コード").InnerText)
                        Call orenge(datagrid)
                    Else
                        hyoukouji.Rows.Add("", "識別コード", "-")
                        Call orenge(datagrid)
                    End If
                    If sisetuM(0).SelectNodes("建築物情報").Item(i).SelectNodes("建築物名称").Count <> 0 Then
                        hyoukouji.Rows.Add("", "名称", sisetuM(0).SelectNodes("建築物情報").Item(i).SelectSingleNode("建築物名称").InnerText)
                        Call orenge(datagrid)
                    Else
                        hyoukouji.Rows.Add("", "名称", "-")
                        Call orenge(datagrid)
                    End If
                    If sisetuM(0).SelectNodes("建築物情報").Item(i).SelectNodes("所在地").Count <> 0 Then
                        hyoukouji.Rows.Add("", "所在地", sisetuM(0).SelectNodes("建築物情報").Item(i).SelectSingleNode("所在地").InnerText)
                        Call orenge(datagrid)
                    Else
                        hyoukouji.Rows.Add("", "所在地", "-")
                        Call orenge(datagrid)
                    End If
                    If sisetuM(0).SelectNodes("建築物情報").Item(i).SelectNodes("建築物基準点緯度").Count <> 0 Then
                        hyoukouji.Rows.Add("", "基準点緯度", sisetuM(0).SelectNodes("建築物情報").Item(i).SelectSingleNode("建築物基準点緯度").InnerText)
                        Call orenge(datagrid)
                    Else
                        hyoukouji.Rows.Add("", "基準点緯度", "-")
                        Call orenge(datagrid)
                    End If
                    If sisetuM(0).SelectNodes("建築物情報").Item(i).SelectNodes("建築物基準点経度").Count <> 0 Then
                        hyoukouji.Rows.Add("", "基準点経度", sisetuM(0).SelectNodes("建築物情報").Item(i).SelectSingleNode("建築物基準点経度").InnerText)
                        Call orenge(datagrid)
                    Else
                        hyoukouji.Rows.Add("", "基準点経度", "-")
                        Call orenge(datagrid)
                    End If
                Next
            End If
        End If

        'ソフトウェア情報
        hyoukouji.Rows.Add("ソ", "フトウェア情報", "")
        ' The software fields follow the same present-or-"-" pattern as the sections above.
        yellow(datagrid)
        If software.Count() = 0 Then
            With hyoukouji
                .Rows.Add("ソ", "フトウェア名", "-")
                .Rows.Add("バ", "ージョン情報", "-")
                .Rows.Add("メ", "ーカ名", "-")
                .Rows.Add("メ", "ーカ連絡先", "-")
                .Rows.Add("ソ", "フトメーカ用TAG", "-")
            End With
        Else
            If software(0).SelectNodes("ソフトウェア名").Count <> 0 Then
                hyoukouji.Rows.Add("ソ", "フトウェア名", software(0).Item("ソフトウェア名").InnerText)
            Else
                hyoukouji.Rows.Add("ソ", "フトウェア名", "-")
            End If
            If software(0).SelectNodes("バージョン情報").Count <> 0 Then
                hyoukouji.Rows.Add("バ", "ージョン情報", software(0).Item("バージョン情報").InnerText)
            Else
                hyoukouji.Rows.Add("バ", "ージョン情報", "-")
            End If
            If software(0).SelectNodes("メーカ名").Count <> 0 Then
                hyoukouji.Rows.Add("メ", "ーカ名", software(0).Item("メーカ名").InnerText)
            Else
                hyoukouji.Rows.Add("メ", "ーカ名", "-")
            End If
            If software(0).SelectNodes("メーカ連絡先").Count <> 0 Then
                hyoukouji.Rows.Add("メ", "ーカ連絡先", software(0).Item("メーカ連絡先").InnerText)
            Else
                hyoukouji.Rows.Add("メ", "ーカ連絡先", "-")
            End If
            If software(0).SelectNodes("ソフトメーカ用TAG").Count <> 0 Then
                hyoukouji.Rows.Add("ソ", "フトメーカ用TAG", software(0).Item("ソフトメーカ用TAG").InnerText)
            Else
                hyoukouji.Rows.Add("ソ", "フトメーカ用TAG", "-")
            End If
        End If
        ' Every 予備 element anywhere in the document adds its own unnumbered row under the same
        ' label. With none, a single "-" row is added, and this group has no heading row.
        If yobi.Count() = 0 Then
            hyoukouji.Rows.Add("予", "備", "-")
        Else
            Dim i As Integer
            For i = 0 To yobi.Count() - 1
                hyoukouji.Rows.Add("予", "備", yobi(i).InnerText)
            Next
        End If
        ' The lookup fields are cleared even when the lookup failed or never ran, so no code or
        ' name carries over to the next load.
        codefile = ""
        beforcode = ""
        aftercode = ""
        '表の行数
        Dim row_h As Integer = hyoukouji.RowCount()
        '表の幅
        Dim width As Integer = hyoukouji.Width()
        ' The height is 23 pixels per row, so 30 rows give 690. The current width is kept, and
        ' Dock Top sets the width once the grid is placed.
        hyoukouji.Size = New Size(width, row_h * 23)

        '行数記録
        row_c = hyoukouji.RowCount()
        TableLayoutPanel2.Controls.Add(hyoukouji)
        ' The wait cursor is set and DoEvents lets pending messages run, so the cursor change and
        ' the new grid can be painted before the subfolder loads below.
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()
        ' Subfolder indexes are looked for beside the index file, in the directory of openfile.
        root = System.IO.Path.GetDirectoryName(openfile)
        Dim filename As String

        ' A subfolder is loaded only when its folder-name element exists, its text equals the
        ' expected name, and the XML file of that name exists inside it. For example, DRAWINGF
        ' needs root\DRAWINGF\DRAWINGF.XML. The path is kept in a field such as drafile before its
        ' load method runs.
        If gyoukeis(0).SelectNodes("完成図フォルダ名").Count = 0 Then
        Else
            filename = gyoukeis(0).Item("完成図フォルダ名").InnerText
            If filename = "DRAWINGF" Then
                drafile = root + "\" + "DRAWINGF\" + "DRAWINGF.XML"
                If System.IO.File.Exists(drafile) = True Then
                    ' For drawings, tabdraf is called before draload.
                    Call tabdraf()
                    Call draload()
                Else
                End If
            Else
            End If
        End If
        ' The remaining folders use the same check in a fixed order: MEET, PLAN, SCHEDULE,
        ' MATERIAL, PROCESS, INSPECT, SALVAGE, MAINT and OTHRS, each with its own load method.
        If gyoukeis(0).SelectNodes("打合せ簿フォルダ名").Count = 0 Then
        Else
            filename = gyoukeis(0).Item("打合せ簿フォルダ名").InnerText
            If filename = "MEET" Then
                meetfile = root + "\" + "MEET\" + "MEET.XML"
                If System.IO.File.Exists(meetfile) = True Then
                    meetload()
                Else
                End If
            Else
            End If

        End If
        If gyoukeis(0).SelectNodes("施工計画書フォルダ名").Count = 0 Then
        Else
            filename = gyoukeis(0).Item("施工計画書フォルダ名").InnerText
            If filename = "PLAN" Then
                planfile = root + "\" + "PLAN\" + "PLAN.XML"
                If System.IO.File.Exists(planfile) = True Then
                    planload()
                Else
                End If
            Else
            End If
        End If
        If gyoukeis(0).SelectNodes("工程表フォルダ名").Count = 0 Then
        Else
            filename = gyoukeis(0).Item("工程表フォルダ名").InnerText
            If filename = "SCHEDULE" Then
                schefile = root + "\" + "SCHEDULE\" + "SCHEDULE.XML"
                If System.IO.File.Exists(schefile) = True Then
                    scheload()
                Else
                End If
            Else
            End If
        End If
        If gyoukeis(0).SelectNodes("機材関係資料フォルダ名").Count = 0 Then
        Else
            filename = gyoukeis(0).Item("機材関係資料フォルダ名").InnerText
            If filename = "MATERIAL" Then
                matefile = root + "\" + "MATERIAL\" + "MATERIAL.XML"
                If System.IO.File.Exists(matefile) = True Then
                    mateload()
                Else
                End If
            Else
            End If
        End If
        If gyoukeis(0).SelectNodes("施工関係資料フォルダ名").Count = 0 Then
        Else
            filename = gyoukeis(0).Item("施工関係資料フォルダ名").InnerText
            If filename = "PROCESS" Then
                procfile = root + "\" + "PROCESS\" + "PROCESS.XML"
                If System.IO.File.Exists(procfile) = True Then
                    procload()
                Else
                End If
            Else
            End If
        End If
        If gyoukeis(0).SelectNodes("検査関係資料フォルダ名").Count = 0 Then
        Else
            filename = gyoukeis(0).Item("検査関係資料フォルダ名").InnerText
            If filename = "INSPECT" Then
                inspfile = root + "\" + "INSPECT\" + "INSPECT.XML"
                If System.IO.File.Exists(inspfile) = True Then
                    inspload()
                Else
                End If
            Else
            End If
        End If
        If gyoukeis(0).SelectNodes("発生材関係資料フォルダ名").Count = 0 Then
        Else
            filename = gyoukeis(0).Item("発生材関係資料フォルダ名").InnerText
            If filename = "SALVAGE" Then
                salvfile = root + "\" + "SALVAGE\" + "SALVAGE.XML"
                If System.IO.File.Exists(salvfile) = True Then
                    salvload()
                Else
                End If
            Else
            End If
        End If
        If gyoukeis(0).SelectNodes("保全に関する資料フォルダ名").Count = 0 Then
        Else
            filename = gyoukeis(0).Item("保全に関する資料フォルダ名").InnerText
            If filename = "MAINT" Then
                mainfile = root + "\" + "MAINT\" + "MAINT.XML"
                If System.IO.File.Exists(mainfile) = True Then
                    mainload()
                Else
                End If
            Else
            End If
        End If
        If gyoukeis(0).SelectNodes("その他資料フォルダ名").Count = 0 Then
        Else
            filename = gyoukeis(0).Item("その他資料フォルダ名").InnerText
            If filename = "OTHRS" Then
                othfile = root + "\" + "OTHRS\" + "OTHRS.XML"
                If System.IO.File.Exists(othfile) = True Then
                    othload()
                Else
                End If
            Else
            End If
        End If
        ' The cursor is restored only after all subfolder loads have run.
        Me.Cursor = Cursors.Default
        TableLayoutPanel2.Select()
        ' The opened file path is recorded in tlp2 and actcon, and Button2 is shown once loading
        ' is finished.
        tlp2 = openfile
        actcon = tlp2
        Button2.Visible = True
    End Sub
End Class
