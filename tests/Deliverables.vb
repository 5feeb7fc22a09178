''' <summary>Small deliverables written into a new temporary folder for each test.</summary>
Module Deliverables

    ''' <summary>
    ''' INDEX_C.XML listing DRAWINGF, PLAN and INSPECT, a meeting folder under another name and a
    ''' schedule folder without its index. PLAN holds four documents covering the ☆/★ marks.
    ''' </summary>
    Function Construction(Optional code As String = "14000000") As String
        ' Nesting the deliverable in pkg leaves its parent free for files that lie outside it,
        ' such as the OUT.PDF a test writes there.
        Dim root As String = Path.Combine(NewDir(), "pkg")
        ' Sorting these by date ascending gives B, C, A, D, and D's file name climbs out of PLAN
        ' to a file that is never written.
        PutXml(Path.Combine(root, "PLAN", "PLAN.XML"),
            Doc("計画書A", "PLAN0001.PDF", "<資料作成日>2020-03-01</資料作成日><資料オリジナルファイル情報><資料オリジナルファイル名>PLAN0001.XLS</資料オリジナルファイル名></資料オリジナルファイル情報>") &
            Doc("計画書B", "PLAN0002.PDF", "<資料作成日>2020-01-01</資料作成日><資料副題>副題B</資料副題><その他><受注者説明文>説明B</受注者説明文></その他>" &
                "<資料オリジナルファイル情報><資料オリジナルファイル名>B.DOC</資料オリジナルファイル名><資料オリジナルファイル作成ソフトウェア名>ワープロ</資料オリジナルファイル作成ソフトウェア名></資料オリジナルファイル情報>" &
                "<資料オリジナルファイル情報><資料オリジナルファイル名>B.JTD</資料オリジナルファイル名></資料オリジナルファイル情報>") &
            Doc("計画書C", "PLAN0003.PDF", "<資料作成日>2020-02-01</資料作成日><その他><予備>x</予備></その他>") &
            Doc("計画書D", "..\PLAN0001.PDF", "<資料作成日>2021-01-01</資料作成日>"))
        ' 1,536,000 bytes is shown as "1,536 KB", which divides by 1000, not 1024.
        PutBytes(Path.Combine(root, "PLAN", "PLAN0001.PDF"), 1536000)
        ' 1499 stays under 1500, so it reads "1 KB" whether the size is rounded or truncated.
        PutBytes(Path.Combine(root, "PLAN", "PLAN0003.PDF"), 1499)
        ' The second entry climbs from INSPECT past pkg to OUT.PDF in the temporary folder itself.
        PutXml(Path.Combine(root, "INSPECT", "INSPECT.XML"), Doc("検査書", "INSP0001.PDF") & Doc("外部", "..\..\OUT.PDF"))
        PutXml(Path.Combine(root, "MEETX", "MEETX.XML"), Doc("打合せ", "M.PDF"))
        PutXml(Path.Combine(root, "DRAWINGF", "DRAWINGF.XML"),
            "<図面情報><図面名称>平面図</図面名称><図面ファイル名>D0001.P21</図面ファイル名><その他/><図面オリジナルファイル情報/></図面情報>")
        PutBytes(Path.Combine(root, "DRAWINGF", "LAYERL_S.PDF"), 2000)
        ' 35.6812 gives 35°, then 0.6812×60 = 40.872 gives 40′ and 0.872×60 = 52.32 gives 52″, so
        ' "354052". 139.7671 gives 139°46′01″ because its 1.56 seconds are cut, not rounded. No
        ' SCHEDULE folder is written.
        Return PutXml(Path.Combine(root, "INDEX_C.XML"),
            "<基礎情報><メディア番号>1</メディア番号><メディア総枚数>2</メディア総枚数>" &
            "<完成図フォルダ名>DRAWINGF</完成図フォルダ名><施工計画書フォルダ名>PLAN</施工計画書フォルダ名>" &
            "<検査関係資料フォルダ名>INSPECT</検査関係資料フォルダ名><打合せ簿フォルダ名>MEETX</打合せ簿フォルダ名>" &
            "<工程表フォルダ名>SCHEDULE</工程表フォルダ名></基礎情報>" &
            "<工事情報><工事名称>テスト道路改良工事</工事名称><工種>舗装工</工種><工種>排水工</工種><契約金額>2500000000</契約金額></工事情報>" &
            "<発注者情報><発注者コード>" & code & "</発注者コード></発注者情報>" &
            "<施設情報><施設基準点緯度>35.6812</施設基準点緯度><施設基準点経度>139.7671</施設基準点経度>" &
            "<建築物情報><建築物名称>A棟</建築物名称></建築物情報></施設情報><予備>メモ</予備>")
    End Function

    ''' <summary>INDEX_D.XML with a REPORT folder of one document and a DRAWING folder of one drawing.</summary>
    Function Services(Optional code As String = "13000000") As String
        Dim root As String = NewDir()
        PutXml(Path.Combine(root, "REPORT", "REPORT.XML"), Doc("報告書", "REP01.PDF"))
        PutBytes(Path.Combine(root, "REPORT", "REP01.PDF"), 3000)
        PutXml(Path.Combine(root, "DRAWING", "DRAWING.XML"), "<図面情報><図面名称>位置図</図面名称><図面ファイル名>D1.PDF</図面ファイル名></図面情報>")
        ' REP01.PDF holds 3000 bytes, which is shown as "3 KB"; D1.PDF is never written.
        Return PutXml(Path.Combine(root, "INDEX_D.XML"),
            "<基礎情報><メディア番号>1</メディア番号><メディア総枚数>1</メディア総枚数><資料フォルダ名>REPORT</資料フォルダ名><図面フォルダ名>DRAWING</図面フォルダ名></基礎情報>" &
            "<業務情報><業務名称>測量業務</業務名称><契約金額>3000000000</契約金額></業務情報><発注者情報><発注者コード>" & code & "</発注者コード></発注者情報>")
    End Function
End Module
