' Builds the cover view for the XML file named by openfile: it loads the document, copies the work
' name and media number into the text boxes, and adds a title label and a three-column summary
' grid to TableLayoutPanel2. The grid runs through the sections for work, orderer, contractor,
' facility with its buildings, software and spare entries, writing "-" wherever an element is
' absent. It also fills the shared fields keido and ido with the facility coordinates, and records
' the file in tlp2 and actcon. When the basic information names the REPORT or DRAWING folder and
' the matching XML exists beside the opened file, it hands off to repoload, or to tabdra and then
' draload.
Imports System.Xml
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '表紙表示用内容執筆メソッド
    Private Sub inddload()

        ' Any failing statement is skipped and execution continues at the next one, so a missing
        ' section element, an unparsable amount or an empty coordinate does not abort building the
        ' cover.
        On Error Resume Next
        Dim colo, datacount As Integer
        Dim hyou As System.Windows.Forms.DataGridView
        Dim esekiStart, esekiEnd As System.Xml.XmlNodeList
        Dim i As Integer
        Dim syutyu As String
        Dim syutyuKingaku As Decimal
        Dim syutyudo, syutyug, sindo, sinkei, syutyudosyosu, syutyudokeiku, sindokeisu, sinkeikeisu As String
        Dim decxml As XmlDocument = New XmlDocument
        Dim conStart, conEnd, tuZansetu, soft, hen As System.Xml.XmlNodeList
        Dim dout, dsuu As String

        ' openfile must already hold the path of the index XML; everything below reads from this
        ' one document.
        decxml.Load(openfile)
        ' GetElementsByTagName matches at any depth in the document, and apart from the spare
        ' entries only the first match of each section, index (0), is read.
        conStart = decxml.GetElementsByTagName("基礎情報")
        conEnd = decxml.GetElementsByTagName("業務情報")
        esekiStart = decxml.GetElementsByTagName("発注者情報")
        esekiEnd = decxml.GetElementsByTagName("受注者情報")
        tuZansetu = decxml.GetElementsByTagName("施設情報")
        soft = decxml.GetElementsByTagName("ソフトウェア情報")
        hen = decxml.GetElementsByTagName("予備")


        '業務名制作
        '業務名称の取り込み
        If conEnd(0).SelectNodes("業務名称").Count <> 0 Then

            ' Only the text box is filled here; the grid row for the same value is added further
            ' down.
            TextBox1.Text = conEnd(0).Item("業務名称").InnerText

        End If


        'メディア番号の制作
        If conStart(0).SelectNodes("メディア番号").Count <> 0 Then

            dout = conStart(0).Item("メディア番号").InnerText

        Else
            dout = ""
        End If

        'メディア総枚数の制作
        If conStart(0).SelectNodes("メディア総枚数").Count <> 0 Then

            dsuu = conStart(0).Item("メディア総枚数").InnerText

        Else
            dsuu = ""
        End If

        ' The "number/total" text, for example "1/2", is written only when both values are
        ' present; otherwise TextBox2 keeps whatever it held before.
        If dout = "" Or dsuu = "" Then


        Else

            TextBox2.Text = dout & "/" & dsuu

        End If


        ' conname is a form-level label that is created afresh on each call and docked to fill its
        ' cell in TableLayoutPanel2.
        conname = New System.Windows.Forms.Label

        With conname
            .Size = New System.Drawing.Size(480, 100)
            .Text = "業務名称："
            .Font = New System.Drawing.Font(15, 15)
            .Dock = System.Windows.Forms.DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleCenter


        End With

        If conEnd(0).SelectNodes("業務名称").Count <> 0 Then

            conname.Text = "業務名称：" & conEnd(0).Item("業務名称").InnerText

        Else

            conname.Text = "業務名称："

        End If

        TableLayoutPanel2.Controls.Add(conname)

        ' hyoukouji is rebuilt on every call and holds one row per item. Each label is split so
        ' that its first character goes in the narrow column 0 and the rest goes in column 1,
        ' while column 2 holds the value.
        hyoukouji = New System.Windows.Forms.DataGridView


        With hyoukouji
            .ColumnCount = 3
            .Anchor = Windows.Forms.AnchorStyles.Top
            .ColumnHeadersVisible = False
            .RowHeadersVisible = False
            .BackgroundColor = Color.LightYellow
            .BorderStyle = BorderStyle.None
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .Dock = Windows.Forms.DockStyle.Top
            .GridColor = Color.Black
            .CurrentCell = Nothing

            ' Margin only takes effect once the grid is placed in TableLayoutPanel2.
            .Margin = New System.Windows.Forms.Padding(30, 20, 50, 10)


            .Columns(0).DefaultCellStyle.BackColor = Color.LightCyan
            .Columns(0).DefaultCellStyle.SelectionBackColor = Color.LightCyan
            .Columns(0).DefaultCellStyle.SelectionForeColor = Color.Black
            .Columns(0).Width = 13
            .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            .Columns(1).DefaultCellStyle.BackColor = Color.LightCyan
            .Columns(1).DefaultCellStyle.SelectionBackColor = Color.LightCyan
            .Columns(1).DefaultCellStyle.SelectionForeColor = Color.Black
            .Columns(1).Width = 200

            ' Column 2 fills the remaining width and wraps its text, so that long values such as
            ' the free-entry field grow the row height rather than being cut off.
            .Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns(2).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            .Columns(2).DefaultCellStyle.SelectionBackColor = Color.White
            .Columns(2).DefaultCellStyle.SelectionForeColor = Color.Black

            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
        End With

        ' hyou refers to the same grid object, and it is the argument passed to the row-colouring
        ' helpers below.
        hyou = hyoukouji

        With hyoukouji
            .Rows.Add("業", "務情報", "")
            ' Row 0 is the section header for the work information, so it is styled directly;
            ' later headers are coloured through yellow and lightyellow.
            .Rows(0).DefaultCellStyle.BackColor = Color.Yellow
            .Rows(0).DefaultCellStyle.SelectionBackColor = Color.Yellow
            .Rows(0).DefaultCellStyle.SelectionForeColor = Color.Black
            .Rows(0).Height = 25
        End With

        ' Without a 業務情報 element, placeholder rows keep the grid layout the same as when the
        ' element exists.
        If conEnd.Count = 0 Then

            With hyoukouji
                .Rows.Add("業", "務番号", "-")
                .Rows.Add("業", "務名称", "-")
                .Rows.Add("業", "務種別", "-")

                .Rows.Add("契", "約金額", "")
                .Rows.Add("履", "行開始日", "-")
                .Rows.Add("履", "行完了日", "-")
                .Rows.Add("業", "務自由記入欄", "-")
            End With

        Else


            If conEnd(0).SelectNodes("業務番号").Count <> 0 Then

                hyoukouji.Rows.Add("業", "務番号", conEnd(0).Item("業務番号").InnerText)

            Else

                hyoukouji.Rows.Add("業", "務番号", "-")

            End If


            If conEnd(0).SelectNodes("業務名称").Count <> 0 Then

                hyoukouji.Rows.Add("業", "務名称", conEnd(0).Item("業務名称").InnerText)

            Else

                hyoukouji.Rows.Add("業", "務名称", "-")

            End If


            If conEnd(0).SelectNodes("業務種別").Count <> 0 Then

                hyoukouji.Rows.Add("業", "務種別", conEnd(0).Item("業務種別").InnerText)

            Else

                hyoukouji.Rows.Add("業", "務種別", "-")

            End If


            '契約金額の制作　通貨書式で表示
            If conEnd(0).SelectNodes("契約金額").Count <> 0 Then

                syutyu = conEnd(0).Item("契約金額").InnerText
                ' Decimal.Parse and ToString("C") both use the current culture. For example,
                ' "1500000" shows as ￥1,500,000 under a Japanese culture. Text that cannot be
                ' parsed raises an error, which is skipped.
                syutyuKingaku = Decimal.Parse(syutyu)

                hyoukouji.Rows.Add("契", "約金額", syutyuKingaku.ToString("C"))

            Else

                hyoukouji.Rows.Add("契", "約金額", "-")

            End If


            If conEnd(0).SelectNodes("履行開始日").Count <> 0 Then

                hyoukouji.Rows.Add("履", "行開始日", conEnd(0).Item("履行開始日").InnerText)

            Else

                hyoukouji.Rows.Add("履", "行開始日", "-")

            End If


            If conEnd(0).SelectNodes("履行完了日").Count <> 0 Then

                hyoukouji.Rows.Add("履", "行完了日", conEnd(0).Item("履行完了日").InnerText)
            Else

                hyoukouji.Rows.Add("履", "行完了日", "-")

            End If

            If conEnd(0).SelectNodes("業務自由記入欄").Count <> 0 Then

                hyoukouji.Rows.Add("業", "務自由記入欄", conEnd(0).Item("業務自由記入欄").InnerText)

            Else

                hyoukouji.Rows.Add("業", "務自由記入欄", "-")

            End If


        End If


        ' Each section header row is added first and a colouring helper is called right after it,
        ' so that the helper acts on the rows as they stand at that moment.
        hyoukouji.Rows.Add("発", "注者情報", "")


        '色変更　発注者情報以外
        yellow(hyou)

        If esekiStart.Count = 0 Then

            With hyoukouji
                .Rows.Add("発", "注者コード", "-")
                .Rows.Add("発", "注者名称", "-")
            End With

        Else

            '発注者コード
            If esekiStart(0).SelectNodes("発注者コード").Count <> 0 Then

                ' codefile and beforcode are set before codechenge runs. The row takes the "code ：
                ' aftercode" form only when aftercode is not empty afterwards. An empty code
                ' skips the lookup entirely.
                beforcode = esekiStart(0).Item("発注者コード").InnerText

                ' An empty code is shown as it is, with no CSV lookup.
                If beforcode = "" Then


                    hyoukouji.Rows.Add("発", "注者コード", esekiStart(0).Item("発注者コード").InnerText)


                Else


                    ' codechenge reads the shared codefile and beforcode and leaves its result in
                    ' aftercode, so both must be set before the call.
                    codefile = FolderName & "\CODE\INDE_HAD.CSV"

                    codechenge()


                    If aftercode = "" Then

                        ' When the lookup finds no name, the row shows the raw code alone.
                        hyoukouji.Rows.Add("発", "注者コード", esekiStart(0).Item("発注者コード").InnerText)

                    Else

                        hyoukouji.Rows.Add("発", "注者コード", beforcode & " ： " & aftercode)

                        beforcode = ""
                        aftercode = ""

                    End If

                End If

            Else

                hyoukouji.Rows.Add("発", "注者コード", "-")

            End If

            '発注者名称
            If esekiStart(0).SelectNodes("発注者名称").Count <> 0 Then

                hyoukouji.Rows.Add("発", "注者名称", esekiStart(0).Item("発注者名称").InnerText)

            Else

                hyoukouji.Rows.Add("発", "注者名称", "-")

            End If

        End If


        hyoukouji.Rows.Add("受", "注者情報", "")

        '受注者情報部分以外を黄色に着色
        yellow(hyou)


        '受注者コード
        If esekiEnd.Count = 0 Then

            With hyoukouji
                .Rows.Add("受", "注者コード", "-")
                .Rows.Add("受", "注者名称", "-")
            End With

        Else

            If esekiEnd(0).SelectNodes("受注者コード").Count <> 0 Then

                hyoukouji.Rows.Add("受", "注者コード", esekiEnd(0).Item("受注者コード").InnerText)

            Else

                hyoukouji.Rows.Add("受", "注者コード", "-")

            End If

            If esekiEnd(0).SelectNodes("受注者名称").Count <> 0 Then

                hyoukouji.Rows.Add("受", "注者名称", esekiEnd(0).Item("受注者名称").InnerText)

            Else

                hyoukouji.Rows.Add("受", "注者名称", "-")

            End If

        End If

        hyoukouji.Rows.Add("施", "設情報", "")

        '施設情報部分以外を黄色に着色
        yellow(hyou)


        If tuZansetu.Count = 0 Then


            hyoukouji.Rows.Add("施", "設識別コード", "-")
            hyoukouji.Rows.Add("施", "設名称", "-")
            hyoukouji.Rows.Add("施", "設基準点緯度", "-")
            hyoukouji.Rows.Add("施", "設基準点経度", "-")


            ' Building header rows use lightyellow, and each building field row is followed by
            ' orenge, which keeps nested building rows coloured apart from the section rows.
            hyoukouji.Rows.Add("建", "築物情報", "")

            lightyellow(hyou)
            hyoukouji.Rows.Add("", "識別コード", "-")
            orenge(hyou)
            hyoukouji.Rows.Add("", "名称", "-")
            orenge(hyou)
            hyoukouji.Rows.Add("", "所在地", "-")
            orenge(hyou)
            hyoukouji.Rows.Add("", "基準点緯度", "-")
            orenge(hyou)
            hyoukouji.Rows.Add("", "基準点経度", "-")
            orenge(hyou)

        Else

            ' The coordinate strings are reset to empty so that a missing element leaves them
            ' empty, and the conversion below then fails and is skipped.
            sinkei = ""
            sindo = ""

            '施設識別コード制作
            If tuZansetu(0).SelectNodes("施設識別コード").Count <> 0 Then

                hyoukouji.Rows.Add("施", "設識別コード", tuZansetu(0).Item("施設識別コード").InnerText)

            Else

                hyoukouji.Rows.Add("施", "設識別コード", "-")

            End If

            '施設名制作
            If tuZansetu(0).SelectNodes("施設名称").Count <> 0 Then

                hyoukouji.Rows.Add("施", "設名称", tuZansetu(0).Item("施設名称").InnerText)

            Else

                hyoukouji.Rows.Add("施", "設名称", "-")

            End If

            '施設基準点緯度制作
            If tuZansetu(0).SelectNodes("施設基準点緯度").Count <> 0 Then

                hyoukouji.Rows.Add("施", "設基準点緯度", tuZansetu(0).Item("施設基準点緯度").InnerText)
                sinkei = tuZansetu(0).Item("施設基準点緯度").InnerText

            Else

                hyoukouji.Rows.Add("施", "設基準点緯度", "-")

            End If

            '施設基準点経度制作
            If tuZansetu(0).SelectNodes("施設基準点経度").Count <> 0 Then

                hyoukouji.Rows.Add("施", "設基準点経度", tuZansetu(0).Item("施設基準点経度").InnerText)
                sindo = tuZansetu(0).Item("施設基準点経度").InnerText


            Else

                hyoukouji.Rows.Add("施", "設基準点経度", "-")

            End If

            ' Decimal degrees are turned into a degrees-minutes-seconds digit string, with minutes
            ' and seconds truncated to two digits. For example, "139.75" gives 139, then 0.75×60 =
            ' 45, then 0×60 = 0, so keido becomes "1394500".
            syutyudokeiku = Int(sindo)
            syutyudo = Format(Int((CDec(sindo) - CDec(syutyudokeiku)) * 60), "00")
            syutyug = Format(Int(((CDec(sindo) - CDec(syutyudokeiku)) * 60 - CDec(syutyudo)) * 60), "00")
            keido = syutyudokeiku & syutyudo & syutyug

            ' The latitude goes through the same conversion. For example, "35.6812" gives 35, then
            ' 0.6812×60 = 40.872, which becomes "40", then 0.872×60 = 52.32, which becomes "52",
            ' so ido becomes "354052".
            sinkeikeisu = Int(sinkei)
            sindokeisu = Format(Int((CDec(sinkei) - CDec(sinkeikeisu)) * 60), "00")
            syutyudosyosu = Format(Int(((CDec(sinkei) - CDec(sinkeikeisu)) * 60 - CDec(sindokeisu)) * 60), "00")

            ido = sinkeikeisu & sindokeisu & syutyudosyosu

            ' Button3 is shown only when a facility section exists, which is the only path that
            ' sets keido and ido.
            Button3.Visible = True


            '建築物情報の制作
            If tuZansetu(0).SelectNodes("建築物情報").Count = 0 Then

                hyoukouji.Rows.Add("建", "築物情報", "")

                lightyellow(hyou)
                hyoukouji.Rows.Add("", "識別コード", "-")
                orenge(hyou)
                hyoukouji.Rows.Add("", "名称", "-")
                orenge(hyou)
                hyoukouji.Rows.Add("", "所在地", "-")
                orenge(hyou)
                hyoukouji.Rows.Add("", "基準点緯度", "-")
                orenge(hyou)
                hyoukouji.Rows.Add("", "基準点経度", "-")
                orenge(hyou)


            Else

                ' Each 建築物情報 child of the first facility gets a numbered header such as "建築物情報1",
                ' followed by five field rows. SelectSingleNode takes the first matching child in
                ' each building.
                For i = 0 To tuZansetu(0).SelectNodes("建築物情報").Count - 1

                    hyoukouji.Rows.Add("建", "築物情報" & i + 1, "")

                    lightyellow(hyou)

                    If tuZansetu(0).SelectNodes("建築物情報").Item(i).SelectNodes("建築物識別コード").Count <> 0 Then

                        hyoukouji.Rows.Add("", "識別コード", tuZansetu(0).SelectNodes("建築物情報").Item(i).SelectSingleNode("建築物識別コード").InnerText)

                        orenge(hyou)

                    Else

                        hyoukouji.Rows.Add("", "識別コード", "-")
                        orenge(hyou)

                    End If

                    If tuZansetu(0).SelectNodes("建築物情報").Item(i).SelectNodes("建築物名称").Count <> 0 Then

                        hyoukouji.Rows.Add("", "名称", tuZansetu(0).SelectNodes("建築物情報").Item(i).SelectSingleNode("建築物名称").InnerText)
                        orenge(hyou)

                    Else

                        hyoukouji.Rows.Add("", "名称", "-")
                        orenge(hyou)

                    End If

                    If tuZansetu(0).SelectNodes("建築物情報").Item(i).SelectNodes("所在地").Count <> 0 Then

                        hyoukouji.Rows.Add("", "所在地", tuZansetu(0).SelectNodes("建築物情報").Item(i).SelectSingleNode("所在地").InnerText)
                        orenge(hyou)

                    Else

                        hyoukouji.Rows.Add("", "所在地", "-")
                        orenge(hyou)

                    End If


                    If tuZansetu(0).SelectNodes("建築物情報").Item(i).SelectNodes("建築物基準点緯度").Count <> 0 Then

                        hyoukouji.Rows.Add("", "基準点緯度", tuZansetu(0).SelectNodes("建築物情報").Item(i).SelectSingleNode("建築物基準点緯度").InnerText)

                        orenge(hyou)

                    Else

                        hyoukouji.Rows.Add("", "基準点緯度", "-")
                        orenge(hyou)

                    End If

                    If tuZansetu(0).SelectNodes("建築物情報").Item(i).SelectNodes("建築物基準点経度").Count <> 0 Then

                        hyoukouji.Rows.Add("", "基準点経度", tuZansetu(0).SelectNodes("建築物情報").Item(i).SelectSingleNode("建築物基準点経度").InnerText)
                        orenge(hyou)

                    Else

                        hyoukouji.Rows.Add("", "基準点経度", "-")
                        orenge(hyou)

                    End If

                Next

            End If

        End If


        hyoukouji.Rows.Add("ソ", "フトウェア情報", "")

        yellow(hyou)

        If soft.Count = 0 Then

            With hyoukouji
                .Rows.Add("ソ", "フトウェア名", "-")
                .Rows.Add("バ", "ージョン情報", "-")
                .Rows.Add("メ", "ーカ名", "-")
                .Rows.Add("メ", "ーカ連絡先", "-")
                .Rows.Add("ソ", "フトメーカ用TAG", "-")
            End With

        Else

            If soft(0).SelectNodes("ソフトウェア名").Count <> 0 Then

                hyoukouji.Rows.Add("ソ", "フトウェア名", soft(0).Item("ソフトウェア名").InnerText)

            Else

                hyoukouji.Rows.Add("ソ", "フトウェア名", "-")

            End If

            If soft(0).SelectNodes("バージョン情報").Count <> 0 Then

                hyoukouji.Rows.Add("バ", "ージョン情報", soft(0).Item("バージョン情報").InnerText)

            Else

                hyoukouji.Rows.Add("バ", "ージョン情報", "-")

            End If

            If soft(0).SelectNodes("メーカ名").Count <> 0 Then

                hyoukouji.Rows.Add("メ", "ーカ名", soft(0).Item("メーカ名").InnerText)

            Else

                hyoukouji.Rows.Add("メ", "ーカ名", "-")

            End If

            If soft(0).SelectNodes("メーカ連絡先").Count <> 0 Then

                hyoukouji.Rows.Add("メ", "ーカ連絡先", soft(0).Item("メーカ連絡先").InnerText)

            Else

                hyoukouji.Rows.Add("メ", "ーカ連絡先", "-")

            End If

            If soft(0).SelectNodes("ソフトメーカ用TAG").Count <> 0 Then

                hyoukouji.Rows.Add("ソ", "フトメーカ用TAG", soft(0).Item("ソフトメーカ用TAG").InnerText)

            Else

                hyoukouji.Rows.Add("ソ", "フトメーカ用TAG", "-")

            End If

        End If


        ' Every 予備 element in the document adds its own row, which differs from the other
        ' sections, where only the first match is read. With no such element, a single "-" row is
        ' added.
        If hen.Count = 0 Then

            hyoukouji.Rows.Add("予", "備", "-")


        Else

            For i = 0 To hen.Count - 1
                hyoukouji.Rows.Add("予", "備", hen.ItemOf(i).InnerText)
            Next

        End If

        ' The shared lookup state is cleared so that a later lookup starts empty.
        codefile = ""
        beforcode = ""
        aftercode = ""

        ' The grid height is the row count times 23 pixels, so 40 rows give 920 pixels. row_c
        ' keeps the row count for use elsewhere on the form.
        datacount = hyoukouji.RowCount
        colo = hyoukouji.Width
        hyoukouji.Size = New System.Drawing.Size(colo, datacount * 23)
        row_c = hyoukouji.RowCount
        TableLayoutPanel2.Controls.Add(hyoukouji)

        ' The wait cursor is set and DoEvents lets the new grid paint before the report and
        ' drawing files, which may take longer, are loaded.
        Me.Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ' root is the folder of the opened file, and the REPORT and DRAWING subfolders are looked
        ' up inside it.
        root = Path.GetDirectoryName(openfile)


        If conStart(0).SelectNodes("資料フォルダ名").Count = 0 Then


        Else

            ' The report is loaded only when the folder name is exactly "REPORT" and the file
            ' REPORT\REPORT.XML exists. Otherwise nothing happens.
            If conStart(0).Item("資料フォルダ名").InnerText = "REPORT" Then

                repofile = root & "\REPORT\REPORT.XML"

                If System.IO.File.Exists(repofile) = True Then

                    repoload()

                Else

                End If

            Else


            End If

        End If


        If conStart(0).SelectNodes("図面フォルダ名").Count = 0 Then


        Else

            ' The drawing part needs the name to be exactly "DRAWING" and the file to exist. When
            ' both hold, tabdra is called before draload.
            If conStart(0).Item("図面フォルダ名").InnerText = "DRAWING" Then

                drafile = root & "\DRAWING\DRAWING.XML"

                If System.IO.File.Exists(drafile) = True Then

                    tabdra()
                    draload()

                Else

                End If


            Else


            End If


        End If

        Me.Cursor = Cursors.Default
        TableLayoutPanel2.Select()
        Button2.Visible = True
        ' tlp2 and actcon both record the file that was just shown.
        tlp2 = openfile

        actcon = tlp2

    End Sub


End Class
