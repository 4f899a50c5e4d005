' Rewrites the sort-key columns of an index DataTable so that rows sort in the intended order.
' Rows are written to a tab-separated temp file, passed through F_CodeConvert, then read back in
' the same order. Each field is then transformed according to the flags: table-driven character
' replacements, removal of a leading "\/", and insertion of a separator after every character.
' When a Kakusu flag is set, composite keys are also built from Yomi segments mapped through
' TableNUMBERData. These keys are padded to lengths taken as maxima over all rows, so a second
' pass runs only after the first pass has seen every row.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Module mdlSORT
	''' <summary>
	''' Returns True only if every stage succeeds. Any exception returns False. Rows rewritten
	''' before a failure keep their new values, because the table is changed in place.
	''' </summary>
	Public Function F_KakoDefSortKey2(ByVal SORTKAKOFlg As mdlSORT.T_SORTKAKOFLG, ByRef dtSORTTable As System.Data.DataTable) As Boolean
		
		' The array has one more slot than there are rows, because VB array bounds are inclusive.
		' K and TI index it from 0.
		Dim OneRecData(dtSORTTable.Rows.Count) As T_IndexPara
		Dim GaSuuji As String
		Dim GaZero As String
		Dim I As Long
		Dim oJ As Long
		Dim sJ As Long
		' Gets one entry per row, but only when Kakusu_SakuinTaisho or Kakusu_Print is set. Later
		' code indexes it by row number under those same flags.
		Dim KakusuData As New List(Of T_KakusuData)
		Dim Temp As String
		Dim Kugiri() As String
		Dim Before As String
		Dim After As String
		Dim TempKakusu As New T_KakusuData
		Dim oneM As String
		Dim M As String
		Dim str As String
		Dim J As Long
		Dim K As Long = -1
		Dim JP As Long
		Dim KP As Long
		Dim TI As Long = -1
		Dim MI As Long
		
		GaSuuji = ""
		GaZero = ""
		
		' The filler width is the length of the first TableNUMBERData AfterString. For example, if
		' that length is 2, GaSuuji is "99" and GaZero is "00". With no table entries, both stay
		' empty.
		If (SORTKAKOFlg.Kakusu_SakuinTaisho Or SORTKAKOFlg.Kakusu_Print) AndAlso g_B2iPARAData.Para_KANKYO.TableNUMBERData.Count > 0 Then
			With g_B2iPARAData.Para_KANKYO.TableNUMBERData.Item(0)
				For I = 1 To Len(.AfterString)
					GaSuuji = GaSuuji & "9"
					GaZero = GaZero & "0"
				Next 
			End With
		End If
		
		Dim SortFrom As String = ""
		Dim SortTo As String = ""
		Temp = ""
		
		Dim Ssave As String = ""
		
		
		' Both temp paths come from F_GetTempFile. Every failure path below deletes both files.
		F_GetTempFile(g_DefaultTempPath & "TempFile.text", SortFrom)
		F_GetTempFile(g_DefaultTempPath & "TempFile.text", SortTo)
		
		Try
			Dim Sread As New System.IO.StreamWriter(SortFrom, True, System.Text.Encoding.Unicode)
			Try
				For Each row As System.Data.DataRow In dtSORTTable.Rows
					
					K += 1

					Try
						' DBNull values are replaced by "" in the DataTable itself, so CStr below
						' cannot fail on nulls.
						If IsDBNull(row("ST_Yomi")) Then
							row("ST_Yomi") = ""
						End If
						If IsDBNull(row("ST_Yomi_Kashira")) Then
							row("ST_Yomi_Kashira") = ""
						End If
						If IsDBNull(row("ST_Key")) Then
							row("ST_Key") = ""
						End If
						If IsDBNull(row("ST_Print")) Then
							row("ST_Print") = ""
						End If
						If IsDBNull(row("ST_Bunrui")) Then
							row("ST_Bunrui") = ""
						End If
						If IsDBNull(row("ST_SakuinTaisho")) Then
							row("ST_SakuinTaisho") = ""
						End If
						
						OneRecData(K).Yomi = CStr(row("ST_Yomi"))
						OneRecData(K).Yomi_Kashira = CStr(row("ST_Yomi_Kashira"))
						OneRecData(K).Key = CStr(row("ST_Key"))
						OneRecData(K).Print = CStr(row("ST_Print"))
						OneRecData(K).Bunrui = CStr(row("ST_Bunrui"))
						OneRecData(K).SakuinTaisho = CStr(row("ST_SakuinTaisho"))
					Catch ex As Exception
						F_KakoDefSortKey2 = False
						Sread.Close()
						F_DeleteFile(SortFrom, True)
						F_DeleteFile(SortTo, True)
						Exit Function
					End Try
					
					' Yomi_Kashira is not written to the file. It is recomputed from Yomi when the
					' converted file is read back.
					Ssave = OneRecData(K).Yomi & vbTab & _
					OneRecData(K).Key & vbTab & _
					OneRecData(K).Print & vbTab & _
					OneRecData(K).Bunrui & vbTab & _
					OneRecData(K).SakuinTaisho
					
					Sread.WriteLine(Ssave)

				Next 
			Catch ex As Exception
				F_KakoDefSortKey2 = False
				Sread.Close()
				F_DeleteFile(SortFrom, True)
				F_DeleteFile(SortTo, True)
				Exit Function
			Finally
				Sread.Close()
			End Try
		Catch ex As Exception
			F_KakoDefSortKey2 = False
			F_DeleteFile(SortFrom, True)
			F_DeleteFile(SortTo, True)
			Exit Function
		End Try
		' The converted output in SortTo is what gets read back. If the conversion fails, the
		' function returns False without touching the rest of the table.
		If Not F_CodeConvert(SortFrom, SortTo, 2, True, Temp) Then
			F_KakoDefSortKey2 = False
			F_DeleteFile(SortFrom, True)
			F_DeleteFile(SortTo, True)
			Exit Function
		End If
		
		Before = ""
		After = ""
		K = -1
		
		Try
			' Lines are matched to rows purely by position, so the conversion must keep line order
			' and count. Each line must have at least five tab-separated fields.
			Using Sread As New System.IO.StreamReader(SortTo, System.Text.Encoding.Default)
			Before = Sread.ReadLine()
			Do While Not Before Is Nothing
				K += 1
				
				Kugiri = Split(Before, vbTab)
				
				OneRecData(K).Yomi = Kugiri(0)
				OneRecData(K).Key = Kugiri(1)
				OneRecData(K).Print = Kugiri(2)
				OneRecData(K).Bunrui = Kugiri(3)
				OneRecData(K).SakuinTaisho = Kugiri(4)
				OneRecData(K).Yomi_Kashira = F_SetYomiKashira(Kugiri(0), False)
				
				Before = Sread.ReadLine()
			Loop 
			Sread.Close()
			End Using
		Catch ex As Exception
			F_KakoDefSortKey2 = False
			F_DeleteFile(SortFrom, True)
			F_DeleteFile(SortTo, True)
			Exit Function
		End Try
		F_DeleteFile(SortFrom, True)
		F_DeleteFile(SortTo, True)
		
		Try
			For TI = 0 To dtSORTTable.Rows.Count - 1
				
				TempKakusu.Kakusu_Yomi = New List(Of String)
				TempKakusu.Kakusu_Print = New List(Of String)
				TempKakusu.Kakusu_Taisyo = New List(Of String)
				
				' TableKATAData pairs are applied in table order, so an earlier replacement can
				' change text that a later pair then matches.
				If SORTKAKOFlg.Yomi Or SORTKAKOFlg.Key Then
					For MI = 0 To g_B2iPARAData.Para_KANKYO.TableKATAData.Count - 1
						With g_B2iPARAData.Para_KANKYO.TableKATAData.Item(MI)
							
							If SORTKAKOFlg.Yomi And OneRecData(TI).Yomi <> "" Then
								OneRecData(TI).Yomi = Replace(OneRecData(TI).Yomi, .BeforeString, .AfterString, , , CompareMethod.Binary)
							End If
							
							If SORTKAKOFlg.Key And OneRecData(TI).Key <> "" Then
								OneRecData(TI).Key = Replace(OneRecData(TI).Key, .BeforeString, .AfterString, , , CompareMethod.Binary)
							End If
						End With
					Next 
				End If
				
				' TableGAIJIData replacements run after the KATA ones, so a Key sees both tables.
				If SORTKAKOFlg.Key Or SORTKAKOFlg.Print Then
					For MI = 0 To g_B2iPARAData.Para_KANKYO.TableGAIJIData.Count - 1
						With g_B2iPARAData.Para_KANKYO.TableGAIJIData.Item(MI)
							If SORTKAKOFlg.Key And OneRecData(TI).Key <> "" Then
								OneRecData(TI).Key = Replace(OneRecData(TI).Key, .BeforeString, .AfterString, , , CompareMethod.Binary)
							End If
							
							If SORTKAKOFlg.Print And OneRecData(TI).Print <> "" Then
								OneRecData(TI).Print = Replace(OneRecData(TI).Print, .BeforeString, .AfterString, , , CompareMethod.Binary)
							End If
						End With
					Next 
				End If
				
				' A leading "\/" is stripped before any other processing of the field.
				If SORTKAKOFlg.Yomi Then
					If Left(OneRecData(TI).Yomi, 2) = "\/" Then
						OneRecData(TI).Yomi = Mid(OneRecData(TI).Yomi, 3)
					End If
					' F_BarReplace runs only when the text contains "ー".
					If InStr(1, OneRecData(TI).Yomi, "ー") > 0 Then
						OneRecData(TI).Yomi = F_BarReplace(OneRecData(TI).Yomi)
					End If
				End If
				
				If SORTKAKOFlg.Key Then
					If Left(OneRecData(TI).Key, 2) = "\/" Then
						OneRecData(TI).Key = Mid(OneRecData(TI).Key, 3)
					End If
					OneRecData(TI).Key = F_SORTMAESYORI(OneRecData(TI).Key)
				End If
				
				If SORTKAKOFlg.Print Then
					If Left(OneRecData(TI).Print, 2) = "\/" Then
						OneRecData(TI).Print = Mid(OneRecData(TI).Print, 3)
					End If
					OneRecData(TI).Print = F_SORTMAESYORI(OneRecData(TI).Print)
				End If
				
				If SORTKAKOFlg.Bunrui Then
					If Left(OneRecData(TI).Bunrui, 2) = "\/" Then
						OneRecData(TI).Bunrui = Mid(OneRecData(TI).Bunrui, 3)
					End If
					OneRecData(TI).Bunrui = F_SORTMAESYORI(OneRecData(TI).Bunrui)
				End If
				
				If SORTKAKOFlg.SakuinTaisho Then
					If Left(OneRecData(TI).SakuinTaisho, 2) = "\/" Then
						OneRecData(TI).SakuinTaisho = Mid(OneRecData(TI).SakuinTaisho, 3)
					End If
					OneRecData(TI).SakuinTaisho = F_SORTMAESYORI(OneRecData(TI).SakuinTaisho)
				End If
				
				' Yomi is split on TableNUMBERKUGIRI into segments. oJ, KP and sJ keep running
				' maxima across all rows: oJ is the longest segment, KP the most segments or Print
				' characters, and sJ the most segments or SakuinTaisho characters.
				If SORTKAKOFlg.Kakusu_SakuinTaisho Or SORTKAKOFlg.Kakusu_Print Then
					
					Kugiri = Split(OneRecData(TI).Yomi, g_B2iPARAData.Para_KANKYO.TableNUMBERKUGIRI)
					
					
					For MI = 0 To UBound(Kugiri)
						TempKakusu.Kakusu_Yomi.Add(Kugiri(MI))
						If oJ < Len(Kugiri(MI)) Then
							oJ = Len(Kugiri(MI))
						End If
					Next 
					
					If KP < TempKakusu.Kakusu_Yomi.Count Then
						KP = TempKakusu.Kakusu_Yomi.Count
					End If
					If sJ < TempKakusu.Kakusu_Yomi.Count Then
						sJ = TempKakusu.Kakusu_Yomi.Count
					End If
					
					TempKakusu.Kakusu_Print = F_SetSORTOneCharList(OneRecData(TI).Print)
					
					If KP < TempKakusu.Kakusu_Print.Count Then
						KP = TempKakusu.Kakusu_Print.Count
					End If
					
					TempKakusu.Kakusu_Taisyo = F_SetSORTOneCharList(OneRecData(TI).SakuinTaisho)
					
					If sJ < TempKakusu.Kakusu_Taisyo.Count Then
						sJ = TempKakusu.Kakusu_Taisyo.Count
					End If
					
					KakusuData.Add(TempKakusu)
				Else
					' Yomi gets the per-character separator only when no Kakusu key is built. In
					' the Kakusu case its raw segments are needed for the second pass.
					If SORTKAKOFlg.Yomi Then
						OneRecData(TI).Yomi = F_SORTMAESYORI(OneRecData(TI).Yomi)
					End If
				End If
				
				' Each character is looked up in TableNUMBERData and replaced by the first
				' matching AfterString. If nothing matches, or the replacement equals the
				' original, the character becomes GaSuuji instead.
				If SORTKAKOFlg.Kakusu_Print Then
					For JP = 0 To KakusuData(TI).Kakusu_Print.Count - 1
						oneM = KakusuData(TI).Kakusu_Print(JP)
						For I = 0 To g_B2iPARAData.Para_KANKYO.TableNUMBERData.Count - 1
							With g_B2iPARAData.Para_KANKYO.TableNUMBERData.Item(I)
								If .BeforeString = KakusuData(TI).Kakusu_Print(JP) Then
									KakusuData(TI).Kakusu_Print(JP) = Replace(KakusuData(TI).Kakusu_Print(JP), .BeforeString, .AfterString, , , CompareMethod.Binary)
									Exit For
								End If
							End With
						Next 
						If oneM = KakusuData(TI).Kakusu_Print(JP) Then
							KakusuData(TI).Kakusu_Print(JP) = GaSuuji
						End If
					Next 
				ElseIf SORTKAKOFlg.Kakusu_SakuinTaisho Then 
					For JP = 0 To KakusuData(TI).Kakusu_Taisyo.Count - 1
						oneM = KakusuData(TI).Kakusu_Taisyo(JP)
						For I = 0 To g_B2iPARAData.Para_KANKYO.TableNUMBERData.Count - 1
							With g_B2iPARAData.Para_KANKYO.TableNUMBERData.Item(I)
								If .BeforeString = KakusuData(TI).Kakusu_Taisyo(JP) Then
									KakusuData(TI).Kakusu_Taisyo(JP) = Replace(KakusuData(TI).Kakusu_Taisyo(JP), .BeforeString, .AfterString, , , CompareMethod.Binary)
									Exit For
								End If
							End With
						Next 
						If oneM = KakusuData(TI).Kakusu_Taisyo(JP) Then
							KakusuData(TI).Kakusu_Taisyo(JP) = GaSuuji
						End If
					Next 
				End If
				
				' SUP_Yomi_Kashira and Out_よみ頭文字 both receive the recomputed Yomi_Kashira.
				dtSORTTable.Rows(TI).Item("ST_Yomi") = OneRecData(TI).Yomi
				dtSORTTable.Rows(TI).Item("ST_Yomi_Kashira") = OneRecData(TI).Yomi_Kashira
				dtSORTTable.Rows(TI).Item("ST_Key") = OneRecData(TI).Key
				dtSORTTable.Rows(TI).Item("ST_Print") = OneRecData(TI).Print
				dtSORTTable.Rows(TI).Item("ST_Bunrui") = OneRecData(TI).Bunrui
				dtSORTTable.Rows(TI).Item("ST_SakuinTaisho") = OneRecData(TI).SakuinTaisho
				dtSORTTable.Rows(TI).Item("SUP_Yomi_Kashira") = OneRecData(TI).Yomi_Kashira
				dtSORTTable.Rows(TI).Item("Out_よみ頭文字") = OneRecData(TI).Yomi_Kashira
				
			Next 
			
			' This pass needs oJ, KP and sJ to be final, which is why it cannot run inside the
			' first loop.
			If SORTKAKOFlg.Kakusu_SakuinTaisho Or SORTKAKOFlg.Kakusu_Print Then
				TI = -1
				For Each row As System.Data.DataRow In dtSORTTable.Rows
					TI += 1
					For I = 0 To KakusuData(TI).Kakusu_Yomi.Count - 1
						str = ""
						For J = 1 To Len(KakusuData(TI).Kakusu_Yomi.Item(I))
							oneM = Mid(KakusuData(TI).Kakusu_Yomi.Item(I), J, 1)
							M = oneM
							For MI = 0 To g_B2iPARAData.Para_KANKYO.TableNUMBERData.Count - 1
								With g_B2iPARAData.Para_KANKYO.TableNUMBERData.Item(MI)
									If .BeforeString = M Then
										M = .AfterString
										str = str & .AfterString
										Exit For
									End If
								End With
							Next 
							
							' GaSuuji is appended when no entry matched, and also when the matched
							' AfterString equals the character itself.
							If oneM = M Then
								str = str & GaSuuji
							End If
						Next 
						
						' The loop bound is inclusive. For example, a segment of length 2 with oJ
						' = 3 gets GaZero twice, so every segment gets at least one GaZero.
						For J = Len(KakusuData(TI).Kakusu_Yomi.Item(I)) To oJ
							str = str & GaZero
						Next 
						KakusuData(TI).Kakusu_Yomi.Item(I) = str
					Next 
					
					If SORTKAKOFlg.Kakusu_Print Then
						' Segments and characters are interleaved pairwise into the composite key.
						' Print pairs use KP as the count, SakuinTaisho pairs use sJ.
						F_SetKakusuYomiOneToEight(KakusuData(TI).Kakusu_Yomi, KP, oJ, GaZero)
						row.Item("ST_Kakusu_Print") = F_SetSORTAddKakusu(KakusuData(TI).Kakusu_Yomi, KakusuData(TI).Kakusu_Print)
					ElseIf SORTKAKOFlg.Kakusu_SakuinTaisho Then 
						F_SetKakusuYomiOneToEight(KakusuData(TI).Kakusu_Yomi, sJ, oJ, GaZero)
						row.Item("ST_Kakusu_SakuinTaisho") = F_SetSORTAddKakusu(KakusuData(TI).Kakusu_Yomi, KakusuData(TI).Kakusu_Taisyo)
					End If
				Next 
			End If
		Catch ex As Exception
			' Temp files are already deleted at this point, so nothing remains to clean up.
			F_KakoDefSortKey2 = False
			Exit Function
		End Try
		
		F_KakoDefSortKey2 = True
	End Function
	
	''' <summary>
	''' Joins the two lists pairwise, stopping at the shorter one. For example, ["A","B","C"] with
	''' ["x","y"] gives "AxBy". Returns "" on any exception.
	''' </summary>
	Public Function F_SetSORTAddKakusu(ByRef yomiStr As List(Of String), ByVal OyaStr As List(Of String)) As String
		
		Dim work As String = ""
		
		Try
			Dim J As Integer
			Dim max As Integer = yomiStr.Count - 1

			If max > OyaStr.Count - 1 Then
				max = OyaStr.Count - 1
			End If

			For J = 0 To max
				work = work & yomiStr.Item(J)
				work = work & OyaStr.Item(J)
			Next

			F_SetSORTAddKakusu = work

		Catch ex As Exception
			F_SetSORTAddKakusu = ""
		End Try
	End Function
	
	''' <summary>
	''' Each "ー" is replaced by F_SHIIN applied to the character just before it. For "アーイ", the
	''' pieces are "ア" and "イ", giving "ア" &amp; F_SHIIN("ア") &amp; "イ". A leading "ー" or two in a
	''' row passes "" to F_SHIIN.
	''' </summary>
	Public Function F_BarReplace(ByVal MOTO As String) As String
		Dim J As Integer
		Dim stJ As String
		Dim workKugiri() As String
		
		workKugiri = Split(MOTO, "ー")
		
		' The last piece has no "ー" after it, so nothing is appended to it.
		For J = 0 To UBound(workKugiri) - 1
			stJ = Right(workKugiri(J), 1)
			stJ = F_SHIIN(stJ)
			workKugiri(J) = workKugiri(J) & stJ
		Next 
		
		F_BarReplace = Join(workKugiri, "")
		
	End Function
	
	''' <summary>
	''' Appends "亜" after every character. For example, "ab" becomes "a亜b亜", and "" stays "". The
	''' argument is ByRef but is not modified.
	''' </summary>
	Public Function F_SORTMAESYORI(ByRef ValueString As String) As String
		
		Dim K As Long
		Dim Temp2 As String = ""
		
		Try
			If ValueString <> "" Then
				For K = 1 To Len(ValueString)
					Temp2 = Temp2 & Mid(ValueString, K, 1) & "亜"
				Next 
			End If
		Catch ex As Exception
			F_SORTMAESYORI = ValueString
			Exit Function
		End Try
		
		F_SORTMAESYORI = Temp2
		
	End Function
	
	''' <summary>
	''' True only for a single letter a–f, in either case. Longer strings return False.
	''' </summary>
	Public Function F_numberAlphabetCheck(ByVal oneData As String) As Boolean
		
		Dim oneDataLow As String
		oneDataLow = LCase(oneData)
		If oneDataLow = "a" Or oneDataLow = "b" Or oneDataLow = "c" Or oneDataLow = "d" Or oneDataLow = "e" Or oneDataLow = "f" Then
			
			F_numberAlphabetCheck = True
		Else
			F_numberAlphabetCheck = False
		End If
		
	End Function
	
	''' <summary>
	''' True only for a single half-width digit "0" to "9".
	''' </summary>
	Public Function F_numberHalfCheck(ByVal oneData As String) As Boolean
		
		If oneData = "0" Or oneData = "1" Or oneData = "2" Or oneData = "3" Or oneData = "4" Or oneData = "5" Or oneData = "6" Or oneData = "7" Or oneData = "8" Or oneData = "9" Then
			
			F_numberHalfCheck = True
		Else
			F_numberHalfCheck = False
		End If
		
	End Function
	
End Module
