' Builds index sort data. F_SetSORTOneCharList splits a reading into sort units. It runs two
' pattern passes in a fixed order, and the second pass reads what the first produced, so pattern
' table n must stay paired with pass n. F_MakeSORTData and F_CopyAllDataTable move index rows from
' a DataTable into a list of T_SakuinElement or into another table. F_SetKakusuYomiOneToEight pads
' a reading list with filler entries, and F_InputYomiDialog asks the user for a missing reading.
' No module state is shared; results come back through ByRef arguments and return values.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module mdlSORT
	
	'**************************************************************************
	'機能：　１文字分の　日本語　英字（１／２）　数字（１／２）　の文字読み順リストを作成する
	'
	'返り：　標準のソート順の１文字ぶんを格納したリスト（1行１文字）
	'
	'機能説明：
	'
	'備考：
	'
	'**************************************************************************
	Public Function F_SetSORTOneCharList(ByVal pChar As String) As List(Of String)
		
		'保存用リスト（１行毎）
		Dim SortList As New List(Of String)
		'ソート用変数
		Dim SortString(3) As List(Of String) 'ソート用の文字列
		' ArrayString(n) holds the patterns tried in pass n, and SortString(n) holds the units
		' pass n reads; pass 1 writes its output into SortString(2).
		Dim ArrayString(3) As List(Of String) '割り当てた文字列
		' Holds the unit emitted just before the current one, and is read only by the test that
		' refuses a "\" following a lone "\" unit.
		Dim SortOK As String 'ソートがＯＫだった文字列
		Dim SortCheckCount As Integer '比較する桁数
		Dim SortFlg As Boolean 'ソートした結果ＯＫだったらTrue
		'その他の変数
		Dim SortNo As Integer 'ソートの優先順
		Dim j As Integer 'ループカウンタ
		Dim k As Integer
		Dim m As Integer
		Dim Buff As String '作業用バッファ
		Dim SortTarget As String
		Dim strCheck As String
		Dim strCompare As String '比較する文字
		
		
		For j = 0 To 2
			ArrayString(j) = New List(Of String)
			SortString(j) = New List(Of String)
		Next 
		'英字、数字の整理
		'A:\\disk_w\b2index_ver2\本体\ソート順データ入門.xlsを参照
		'★と＊と半角スペースをMAX,中央、最小に置き換える
		'#9999999;
		'#9999999(全);
		'半角数字（１）
		ArrayString(1).Add("#9999999;")
		ArrayString(1).Add("\_c99999")
		ArrayString(1).Add("\uFFFFFFFF")
		ArrayString(1).Add("<MOR2 code=FFFF>") '代わりのデータがある場合はここに入れる
		'半角数字（２）
		ArrayString(2).Add("#9999999(全);")
		' A "全" at the end of a pass 2 pattern accepts whatever unit sits there, including a unit
		' already grouped in pass 1.
		ArrayString(2).Add("\_n9999:全")
		ArrayString(2).Add("\_a9999:全")
		
		
		'対象の文字列を１文字ずつ登録
		For j = 1 To VB.Len(pChar)
			' Mid is 1-based, so each character of pChar becomes one unit; an empty pChar gives no
			' units and an empty result list.
			SortString(1).Add(VB.Mid(pChar, j, 1))
		Next j
		
		'英字、数字を整理
		SortOK = ""
		' Pass 1 sends both grouped matches and unmatched characters to SortString(2); pass 2
		' sends everything to SortList. For example, "#1234567;" fully matches "#9999999;" in pass
		' 1 and becomes one unit; in pass 2 it is longer than one character, so it skips matching
		' and is emitted unchanged as a single entry.
		For SortNo = 1 To 2 '半角数字（２）使わなかった場合は３必要
			SortCheckCount = 0
			SortOK = "" '前回終わりの半角数字（１）を引き継がないため
			' The upper bound is fixed when the loop starts; that is sound here because nothing is
			' added to this list during its own pass.
			For j = 0 To SortString(SortNo).Count - 1
				
				'チェック対象文字列
				strCheck = SortString(SortNo).Item(j)
				
				'すでに当てはまった文字列中でなければ
				If VB.Len(strCheck) = 1 Then
					' Patterns are tried in the order they were added above, and the first full
					' match wins.
					For k = 0 To ArrayString(SortNo).Count - 1
						'すでに当てはまった文字列中を検索（比較対象の文字列は１文字のみ）
						SortTarget = ArrayString(SortNo).Item(k) '...１対多の文字が入っている配列の１つめ
						' "\", "#" and "<" enter the inner loop only when the pattern's first
						' character matches and enough characters remain. "\" is also refused
						' right after an item that was itself "\".
						If VB.LCase(VB.Left(SortTarget, 1)) = VB.LCase(strCheck) And SortString(SortNo).Count - j >= VB.Len(SortTarget) And ((strCheck = "\" And SortOK <> "\") Or strCheck = "#" Or strCheck = "<") Then
							'１対多の文字がありそのまま代入できる場合
							SortCheckCount = SortCheckCount + 1
							' Each further pattern character is checked against the next unit. "9"
							' accepts a half-width digit per F_numberHalfCheck, and "f" or "F"
							' also accepts a letter per F_numberAlphabetCheck. "全" accepts any
							' unit, and any other character must equal the unit, ignoring case.
							For m = 1 To VB.Len(SortTarget) - 1
								' Running out of units counts as a mismatch.
								If SortString(SortNo).Count > j + m Then  '追加部分
									'含まれている文字が代入できる場合（１文字目は調べた）
									strCompare = SortString(SortNo).Item(j + m)
									Buff = VB.Mid(SortTarget, m + 1, 1)
									If Buff = "9" And F_numberHalfCheck(strCompare) = True Then
										'１対多の文字が半角数字の場合 '
										SortFlg = True
										SortCheckCount = SortCheckCount + 1
									ElseIf VB.LCase(Buff) = "f" And (F_numberHalfCheck(strCompare) = True Or F_numberAlphabetCheck(strCompare) = True) Then
										'１対多の文字が英字が場合
										SortFlg = True
										SortCheckCount = SortCheckCount + 1
									ElseIf Buff = "全" Then
										'１多の文字が半角英数字の場合(半角数字)
										SortFlg = True
										SortCheckCount = SortCheckCount + 1
									ElseIf VB.LCase(Buff) = VB.LCase(strCompare) Then
										'一致している場合
										SortFlg = True
										SortCheckCount = SortCheckCount + 1
									Else
										'一致しない場合一致していない場合
										SortFlg = False
										' Clearing the count means a partial match leaves nothing
										' behind, and the next pattern starts fresh.
										SortCheckCount = 0
										Exit For
									End If
								Else
									SortFlg = False
									SortCheckCount = 0
									Exit For '追加
								End If
							Next 
						Else
							SortFlg = False '追加
						End If
						' SortFlg is True here only after every character of the pattern matched,
						' so the remaining patterns are skipped.
						If SortFlg = True Then
							Exit For
						End If
					Next 
				End If
				
				' An unmatched unit is passed on alone: to the next pass from pass 1, or straight
				' to the result from pass 2.
				If SortFlg = False Then
					'１対多の文字がない場合仮置き
					strCheck = SortString(SortNo).Item(j)
					If SortNo = 2 Then
						SortList.Add(strCheck)
					Else
						SortString(SortNo + 1).Add(strCheck)
					End If
					
				Else
					strCheck = ""
					' On success SortCheckCount equals the pattern length, so this joins exactly
					' the matched units; empty units add nothing.
					For k = 0 To SortCheckCount - 1
						If SortString(SortNo).Item(j + k) <> "" Then ' 追加分
							strCheck = strCheck & SortString(SortNo).Item(j + k) '一つ前のインデックス + 対象文字列
						End If
					Next 
					If SortNo = 1 Then
						SortString(SortNo + 1).Add(strCheck)
					Else
						SortList.Add(strCheck)
					End If
					' This skips past the units just consumed, and Next adds one more; a 9-unit
					' match at j = 0 continues at j = 9.
					j = j + (SortCheckCount - 1)
				End If
				
				SortCheckCount = 0
				' The reset makes a unit that skips matching, because it is longer than one
				' character, count as unmatched on the next iteration.
				SortFlg = False
				' For example, in "\\_c12345" the first "\" matches nothing because its next unit
				' is "\" and not "_". SortOK then becomes "\", so the second "\" may not start
				' "\_c99999", and the text stays as single characters.
				SortOK = strCheck
				
			Next 
			
		Next 
		
		'呼び出し元のリストに戻す
		Return SortList
		
	End Function
	
	'**************************************************************************
	'機能：　ソート処理メイン(呼出元は
	'
	'返り：　True OK, False NG
	'
	'機能説明：
	'
	'備考：
	'
	'**************************************************************************
	Public Function F_MakeSORTData(ByRef dtTable As DataTable, ByRef InfoList As System.Collections.Generic.List(Of mdlglobal.T_SakuinElement), ByRef ErrMessage As String) As Boolean
		
		' Appends one element per row to InfoList without clearing it first, so entries from
		' earlier calls remain.
		ErrMessage = "" 'エラーメッセージクリア
		
		'変数の定義
		Dim uSakuinElement As mdlglobal.T_SakuinElement
		Dim dtRow As DataRow = Nothing
		
		uSakuinElement = New mdlglobal.T_SakuinElement
		'ソートした結果のリスト出力
		Try
			' If any row fails, for example on a missing column, the elements added before it stay
			' in InfoList and False is returned.
			For Each dtRow In dtTable.Rows
				' ToString gives DBNull values as empty strings, so every field arrives as a
				' String.
				uSakuinElement.SakuinID = dtRow.Item("索引ID").ToString
				uSakuinElement.Yomi = dtRow.Item("よみ").ToString
				uSakuinElement.Key = dtRow.Item("キー").ToString
				uSakuinElement.Print = dtRow.Item("印刷").ToString
				uSakuinElement.Relation = dtRow.Item("関係").ToString
				uSakuinElement.Nomble = dtRow.Item("ノンブル不使用").ToString
				uSakuinElement.Bunrui = dtRow.Item("分類").ToString
				uSakuinElement.ID = dtRow.Item("id").ToString
				uSakuinElement.Sakuin = dtRow.Item("索引対象").ToString
				uSakuinElement.CPOSI.Nom1 = dtRow.Item("ノンブル1").ToString
				uSakuinElement.CPOSI.Nom2 = dtRow.Item("ノンブル2").ToString
				uSakuinElement.CPOSI.Dan_Number = dtRow.Item("段番号").ToString
				uSakuinElement.SakuDel = dtRow.Item("索引削除").ToString
				uSakuinElement.Main = dtRow.Item("メイン").ToString
				InfoList.Add(uSakuinElement)
			Next 
		Catch ex As Exception
			ErrMessage = "ソートした結果のリスト追加に失敗しました。"
			Return False
		End Try
		
		Return True '正常終了
		
	End Function
	
	'**************************************************************************
	'機能：　カタカナのよみデータを１バイト目から８バイト目まで設定する
	'
	'返り：　なし
	'
	'機能説明：
	'
	'備考：
	'
	'**************************************************************************
	Public Sub F_SetKakusuYomiOneToEight(ByRef yomiStr As List(Of String), ByVal BunLength As Integer, ByVal CharLength As Integer, ByVal SetString As String)
		
		'◇◇変数の定義◇◇
		
		Dim CheckStr As String
		Dim first_i As Integer 'ループカウンタ初期値
		Dim last_i As Integer 'ループカウンタ終了値
		Dim i As Integer 'ループカウンタ
		Dim Start_i As Integer 'よみをセットするリストの最初の添字
		
		'チェック用の文字列を作成
		CheckStr = ""
		' The loop runs CharLength + 1 times. For example, CharLength 7 with SetString "A" gives
		' "AAAAAAAA", and a negative CharLength gives an empty filler.
		first_i = 0
		last_i = CharLength
		For i = first_i To last_i
			CheckStr = CheckStr & SetString
		Next 
		
		'よみをセットするリストの長さに足りない部分を半角文字で充填する
		Start_i = 0
		' Pads yomiStr up to BunLength entries, all holding the same filler. With 3 entries and
		' BunLength 8, five are added; a BunLength at or below the count adds none.
		last_i = BunLength - 1
		For i = Start_i To last_i
			' Each pass adds at most one entry, only while i is not less than the current count.
			' Existing entries are never changed.
			If i >= yomiStr.Count Then
				yomiStr.Add(CheckStr)
			End If
		Next 
		
	End Sub
	
	'**************************************************************************
	'機能：　DataTabから返したデータを結果DataTableに登録
	'
	'返り：　True OK, False NG
	'
	'機能説明：
	'
	'備考：
	'
	'**************************************************************************
	Public Function F_CopyAllDataTable(ByRef MotoDataTable As DataTable, ByRef dtSORTTable As DataTable, ByVal CopyMode As Short) As Boolean
		
		Dim dr As DataRow
		Dim dtRow As DataRow
		
		'全てのデータをコピー//
		'コピーモード：
		'   　　１＝主要項目
		' 　　　２＝主要項目＋その他の項目
		' 　　　３＝すべて項目（主要項目＋その他の項目＋付加項目）
		' よみ、キーフィールドに文字を代入
		'よみの１バイト目から８バイト目までに文字を代入（装飾文字）
		'半角アスキー文字であれば好きな文字でOK
		dtSORTTable.Rows.Clear()
		' The destination was emptied just before this, so after a failure it holds only the rows
		' copied before the error. False is then returned without a message.
		Try
			For Each dtRow In MotoDataTable.Rows
				' NewRow takes dtSORTTable's schema. Every named column must exist in both tables,
				' or the indexer throws and the copy stops.
				dr = dtSORTTable.NewRow
				
				'主要項目
				If CopyMode = 1 Or CopyMode = 2 Then
					
					' Modes 1 and 2 copy these core columns as objects, so DBNull values stay
					' DBNull rather than becoming strings.
					dr.Item("索引ID") = dtRow("索引ID")
					dr.Item("よみ") = dtRow("よみ")
					dr.Item("キー") = dtRow("キー")
					dr.Item("印刷") = dtRow("印刷")
					dr.Item("関係") = dtRow("関係") 'NULL値
					dr.Item("ノンブル不使用") = dtRow("ノンブル不使用")
					dr.Item("分類") = dtRow("分類")
					dr.Item("id") = dtRow("id")
					dr.Item("索引対象") = dtRow("索引対象")
					dr.Item("ノンブル1") = dtRow("ノンブル1")
					dr.Item("ノンブル2") = dtRow("ノンブル2") 'NULL値
					dr.Item("段番号") = dtRow("段番号")
					dr.Item("索引削除") = dtRow("索引削除")
					dr.Item("メイン") = dtRow("メイン")
					
				End If
				'その他の項目
				If CopyMode = 2 Then
					'<ST_*****>
					dr.Item("ST_id_File") = dtRow("ST_id_File")
					dr.Item("ST_id_Auto") = dtRow("ST_id_Auto")
					dr.Item("ST_Kakusu_SakuinTaisho") = dtRow("ST_Kakusu_SakuinTaisho") 'NULL値
					dr.Item("ST_Kakusu_Print") = dtRow("ST_Kakusu_Print")
					dr.Item("ST_Yomi_Kashira") = dtRow("ST_Yomi_Kashira")
					dr.Item("ST_SakuinID") = dtRow("ST_SakuinID") 'NULL値
					dr.Item("ST_Yomi") = dtRow("ST_Yomi")
					dr.Item("ST_Key") = dtRow("ST_Key")
					dr.Item("ST_Print") = dtRow("ST_Print")
					dr.Item("ST_Kankei") = dtRow("ST_Kankei")
					dr.Item("ST_NumbleUse") = dtRow("ST_NumbleUse")
					dr.Item("ST_Bunrui") = dtRow("ST_Bunrui")
					dr.Item("ST_id") = dtRow("ST_id")
					dr.Item("ST_SakuinTaisho") = dtRow("ST_SakuinTaisho")
					dr.Item("ST_NumbleNo1") = dtRow("ST_NumbleNo1")
					dr.Item("ST_NumbleNo2") = dtRow("ST_NumbleNo2")
					dr.Item("ST_DanNo") = dtRow("ST_DanNo")
					dr.Item("ST_SakuinDelete") = dtRow("ST_SakuinDelete") 'NULL値
					dr.Item("ST_MainFlg") = dtRow("ST_MainFlg")
					'<SUP_*****>
					dr.Item("SUP_id_File") = dtRow("SUP_id_File")
					dr.Item("SUP_id_Auto") = dtRow("SUP_id_Auto")
					dr.Item("SUP_Kakusu_SakuinTaisho") = dtRow("SUP_Kakusu_SakuinTaisho") 'NULL値
					dr.Item("SUP_Kakusu_Print") = dtRow("SUP_Kakusu_Print")
					dr.Item("SUP_Yomi_Kashira") = dtRow("SUP_Yomi_Kashira")
					dr.Item("SUP_SakuinID") = dtRow("SUP_SakuinID") 'NULL値
					dr.Item("SUP_Yomi") = dtRow("SUP_Yomi")
					dr.Item("SUP_Key") = dtRow("SUP_Key")
					dr.Item("SUP_Print") = dtRow("SUP_Print")
					dr.Item("SUP_Kankei") = dtRow("SUP_Kankei")
					dr.Item("SUP_NumbleUse") = dtRow("SUP_NumbleUse")
					dr.Item("SUP_Bunrui") = dtRow("SUP_Bunrui")
					dr.Item("SUP_id") = dtRow("SUP_id")
					dr.Item("SUP_SakuinTaisho") = dtRow("SUP_SakuinTaisho")
					dr.Item("SUP_NumbleNo1") = dtRow("SUP_NumbleNo1")
					dr.Item("SUP_NumbleNo2") = dtRow("SUP_NumbleNo2")
					dr.Item("SUP_DanNo") = dtRow("SUP_DanNo")
					dr.Item("SUP_SakuinDelete") = dtRow("SUP_SakuinDelete")
					dr.Item("SUP_MainFlg") = dtRow("SUP_MainFlg")
					'まとめ見出し用
					dr.Item("FirstSakuinTaisyo") = dtRow("FirstSakuinTaisyo")
					dr.Item("FirstPrint") = dtRow("FirstPrint")
					dr.Item("Matome_SakuinID") = dtRow("Matome_SakuinID")
					dr.Item("Matome_Yomi") = dtRow("Matome_Yomi")
					dr.Item("Matome_Key") = dtRow("Matome_Key")
					dr.Item("Matome_Print") = dtRow("Matome_Print")
					dr.Item("Matome_Kankei") = dtRow("Matome_Kankei")
					dr.Item("Matome_NumbleUse") = dtRow("Matome_NumbleUse")
					dr.Item("Matome_Bunrui") = dtRow("Matome_Bunrui")
					dr.Item("Matome_id") = dtRow("Matome_id")
					dr.Item("Matome_SakuinTaisho") = dtRow("Matome_SakuinTaisho")
					dr.Item("Matome_NumbleNo1") = dtRow("Matome_NumbleNo1")
					dr.Item("Matome_NumbleNo2") = dtRow("Matome_NumbleNo2")
					dr.Item("Matome_DanNo") = dtRow("Matome_DanNo")
					dr.Item("Matome_SakuinDelete") = dtRow("Matome_SakuinDelete")
					dr.Item("Matome_MainFlg") = dtRow("Matome_MainFlg")
					dr.Item("Matome_id_File") = dtRow("Matome_id_File")
					dr.Item("Matome_id_Auto") = dtRow("Matome_id_Auto")
					dr.Item("Matome_Yomi_Kashira") = dtRow("Matome_Yomi_Kashira")
					dr.Item("renban_NumbleNo1") = dtRow("renban_NumbleNo1")
					dr.Item("renban_NumbleNo2") = dtRow("renban_NumbleNo2")
					dr.Item("renban_DanNo") = dtRow("renban_DanNo")
					dr.Item("renban_DanNo2") = dtRow("renban_DanNo2")
					dr.Item("renban_MainFlg") = dtRow("renban_MainFlg")
					dr.Item("renban_MainFlg2") = dtRow("renban_MainFlg2")
					dr.Item("renban_id_File") = dtRow("renban_id_File")
					dr.Item("renban_id_File2") = dtRow("renban_id_File2")
					'出力用フィールド項目
					dr.Item("Out_索引ID") = dtRow("Out_索引ID")
					dr.Item("Out_よみ") = dtRow("Out_よみ")
					dr.Item("Out_よみ頭文字") = dtRow("Out_よみ頭文字")
					dr.Item("Out_キー") = dtRow("Out_キー")
					dr.Item("Out_印刷") = dtRow("Out_印刷")
					dr.Item("Out_関係") = dtRow("Out_関係")
					dr.Item("Out_ノンブル不使用") = dtRow("Out_ノンブル不使用")
					dr.Item("Out_分類") = dtRow("Out_分類")
					dr.Item("Out_id") = dtRow("Out_id")
					dr.Item("Out_索引対象") = dtRow("Out_索引対象")
					dr.Item("Out_ノンブル1") = dtRow("Out_ノンブル1")
					dr.Item("Out_ノンブル2") = dtRow("Out_ノンブル2")
					dr.Item("Out_段番号") = dtRow("Out_段番号")
					dr.Item("Out_段番号2") = dtRow("Out_段番号2")
					dr.Item("Out_索引削除") = dtRow("Out_索引削除")
					dr.Item("Out_メイン") = dtRow("Out_メイン")
					dr.Item("Out_メイン2") = dtRow("Out_メイン2")
					dr.Item("Out_メイン列") = dtRow("Out_メイン列") 'F_MakeSortFileデバッグ用
					dr.Item("Out_メイン列2") = dtRow("Out_メイン列2") 'F_MakeSortFileデバッグ用
				End If
				
				' When CopyMode is neither 1 nor 2, neither block runs, so each added row holds
				' only the column defaults.
				dtSORTTable.Rows.Add(dr) 'レコード追加
				
			Next 
		Catch exp As Exception
			Return False
		End Try
		
		Return True '正常終了
		
	End Function
	
	'**************************************************************************
	'機能：　キーよみデスクのタイトルを作成する
	'
	'返り：　True OK, False NG
	'
	'機能説明：
	'
	'備考：
	'
	'**************************************************************************
	Public Function F_InputYomiDialog(ByVal RowNo As Long, ByRef YomiData As String, ByVal KeyData As String, ByVal SakuinTaisyo As String, ByVal PrintData As String, ByRef ErrMessage As String) As Boolean
		
		'変数定義
		Dim buff As String
		
		ErrMessage = "" 'エラーメッセージクリア
		
		' The prompt gets a key line when KeyData is non-empty, and a print line only when
		' SakuinTaisyo is empty.
		buff = ""
		If IsDBNull(KeyData) = True Then
			KeyData = ""
		End If
		If KeyData <> "" Then
			buff = buff & "　　キー　「" & KeyData & "」" & vbCrLf
		End If
		If SakuinTaisyo = "" Then
			If PrintData <> "" Then
				buff = buff & "　　印刷　「" & PrintData & "」" & vbCrLf
			End If
			' The + binds tighter than &, so the zero-based RowNo is shown one-based; RowNo 0
			' appears as "1 行目".
			YomiData = InputBox(RowNo + 1 & " 行目にある" & vbCrLf _
				 & "　　索引対象　なし" & vbCrLf _
				 & buff _
				 & "の　[よみ]　を入力してください", "[よみ]が未入力です", "")
		Else
			YomiData = InputBox(RowNo + 1 & " 行目にある" & vbCrLf _
				 & "　　索引対象　「" & SakuinTaisyo & "」" & vbCrLf _
				 & buff _
				 & "の　[よみ]　を入力してください", "[よみ]が未入力です", "")
		End If
		' InputBox returns an empty string on Cancel, so cancelling and a blank entry both return
		' False; YomiData is overwritten either way.
		If YomiData = "" Then
			Return False '未入力の場合
		Else
			Return True
		End If
		
	End Function
End Module
