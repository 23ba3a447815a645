' Guesses the text encoding of a byte array by scoring at most its first 1000 bytes against
' several Japanese and Unicode encodings. Each Judge function walks the sample, adds weights for
' bytes or sequences valid in its encoding, and returns strCode*100/(2*sampleLength), so text made
' entirely of recognized multibyte sequences scores about 100 and plain ASCII about 50. With
' fixFlag set, the JIS, UTF-16 and UTF-8 judges return JUDGEFIX as soon as they meet a decisive
' marker (an escape sequence or byte order mark). GetCode runs only the UTF-8 and Shift_JIS
' judges, returns early on a JUDGEFIX result, and otherwise picks the higher score.
Option Explicit On
Option Infer Off

Friend Class Encode
	''' <summary>
	''' Modes switched by JIS escape sequences in JudgeJIS; ctrl is the default value, so bytes
	''' before any escape are scored as ASCII.
	''' </summary>
	Private Enum JISMODE
		ctrl
		asci
		roma
		kana
		kanO
		kanN
		kanH
	End Enum
	''' <summary>
	''' Returned by a judge that finds a decisive marker; GetCode treats any score at or above it as
	''' conclusive.
	''' </summary>
	Private Const JUDGEFIX As Integer = 9999
	Private Const JUDGESIZEMAX As Integer = 1000

	''' <summary>
	''' One point per plain byte and two per byte of a recognized multibyte sequence, so valid
	''' multibyte text scores twice what ASCII does.
	''' </summary>
	Private Const SingleByteWeight As Integer = 1
	Private Const Multi_ByteWeight As Integer = 2

	''' <summary>
	''' Expects a non-empty array: for an empty one the judges' divisor (lngCodeSize+1)*2 is zero.
	''' </summary>
	Public Shared Function GetCode(ByRef bytCode As Byte()) As System.Text.Encoding
		Dim rtn As System.Text.Encoding
		Dim startRate As Long
		Dim uniRate As Long

           ' UTF-8 runs first so that a UTF-8 byte order mark decides the result before Shift_JIS
           ' is scored.
           uniRate = JudgeUTF8(bytCode, True)
           If uniRate >= JUDGEFIX Then
               Return System.Text.Encoding.GetEncoding(65001)
           End If

           'Shift_JIS
           startRate = JudgeSJIS(bytCode, True)
           If startRate >= JUDGEFIX Then
               Return System.Text.Encoding.GetEncoding(932)
           End If

           ' The first test is always true, so this reduces to startRate >= uniRate: code page 932
           ' wins ties, and UTF-8 is chosen only with a strictly higher score.
           If startRate >= startRate And startRate >= uniRate Then
			rtn = System.Text.Encoding.GetEncoding(932)
			'UTF8
		ElseIf  uniRate >= startRate And  uniRate >= uniRate Then
               rtn = System.Text.Encoding.GetEncoding(65001)
           Else             'Shift_JIS
               rtn = System.Text.Encoding.GetEncoding(932)
		End If

		Return rtn
	End Function

       ''' <summary>
       ''' Scores Shift_JIS: a lead byte 81–9F or E0–EF followed by a trail byte 40–7E or 80–FC
       ''' scores 4 for the pair, while half-width kana A1–DF, ASCII and control bytes score 1 each;
       ''' other bytes score 0.
       ''' </summary>
       Private Shared Function JudgeSJIS(ByRef bytCode As Byte(), Optional ByVal fixFlag As Boolean = False) As Long
           Dim lngCounter As Integer
           Dim strCode As Long
           ' 999 is the last index scanned, so at most 1000 bytes are sampled; shorter arrays
           ' clamp it to UBound.
           Dim lngCodeSize As Long = 999
           If lngCodeSize > UBound(bytCode) Then lngCodeSize = UBound(bytCode)

           For lngCounter = 0 To lngCodeSize
               'SJISの第1バイトは0x81-0x9F,0xE0-0xEF
               If (bytCode(lngCounter) >= &H81 And bytCode(lngCounter) <= &H9F) Or _
                       (bytCode(lngCounter) >= &HE0 And bytCode(lngCounter) <= &HEF) Then       'JISか、機種依存文字か
                   ' A lead byte in the last position has no trail byte to check and scores
                   ' nothing.
                   If lngCounter <= UBound(bytCode) - 1 Then
                       If (bytCode(lngCounter + 1) >= &H40 And bytCode(lngCounter + 1) <= &H7E) Or _
                               (bytCode(lngCounter + 1) >= &H80 And bytCode(lngCounter + 1) <= &HFC) Then       'JISか、機種依存文字か
                           strCode = strCode + Multi_ByteWeight * 2  '2Byte文字でSJIS判定された場合、漢字である可能性大
                           ' Skips the trail byte so it is not rescored as a lead or kana byte.
                           lngCounter = lngCounter + 1
                       End If
                   End If
               ElseIf bytCode(lngCounter) >= &HA1 And bytCode(lngCounter) <= &HDF Then   'SJISなら半角カナである可能性が高い
                   strCode = strCode + SingleByteWeight '半角カナ文字はSJISであると仮定

               ElseIf bytCode(lngCounter) >= &H20 And bytCode(lngCounter) <= &H7E Then     ' 半角ASCII
                   strCode = strCode + SingleByteWeight

               ElseIf bytCode(lngCounter) >= &H0 And bytCode(lngCounter) <= &H1F Or bytCode(lngCounter) = &H7F Then       ' 制御コード
                   strCode = strCode + SingleByteWeight

               Else
               End If

           Next

           ' Example: four ASCII bytes score 4, giving 4*100/8 = 50; two bytes forming one valid
           ' pair score 4*100/4 = 100.
           JudgeSJIS = strCode * 100 / ((lngCodeSize + 1) * 2)
       End Function
	''' <summary>
	''' Scores ISO-2022-JP style text by tracking the mode set by the last escape sequence and
	''' scoring the following bytes by that mode's rules.
	''' </summary>
	Private Shared Function JudgeJIS(ByRef bytCode() As Byte, Optional ByVal fixFlag As Boolean = False) As Long
		Dim lngCounter As Integer
		Dim strCode As Long
		Dim lngCodeSize As Long = 999
		Dim modeCode As JISMODE

		If lngCodeSize > UBound(bytCode) Then lngCodeSize = UBound(bytCode)

		For lngCounter = 0 To lngCodeSize
			If bytCode(lngCounter) = &H1B Then       'Escシーケンスをチェック
				' An ESC among the last two bytes cannot hold a full sequence and scores 0.
				If lngCounter > UBound(bytCode) - 2 Then
				Else
					If bytCode(lngCounter + 1) = &H28 And bytCode(lngCounter + 2) = &H42 Then      ' ASCII
						modeCode = JISMODE.asci
						' Each recognized three-byte escape adds 6 and skips its two remaining
						' bytes; with fixFlag it returns JUDGEFIX at once.
						strCode = strCode + Multi_ByteWeight * 3    'シーケンスが合っていたのでJIS判定
						lngCounter = lngCounter + 2
						If fixFlag = True Then
							JudgeJIS = JUDGEFIX
							Exit Function
						End If
					ElseIf bytCode(lngCounter + 1) = &H28 And bytCode(lngCounter + 2) = &H4A Then      ' ROMAN
						modeCode = JISMODE.roma
						strCode = strCode + Multi_ByteWeight * 3    'シーケンスが合っていたのでJIS判定
						lngCounter = lngCounter + 2
						If fixFlag = True Then
							JudgeJIS = JUDGEFIX
							Exit Function
						End If
					ElseIf bytCode(lngCounter + 1) = &H28 And bytCode(lngCounter + 2) = &H49 Then      ' 半角カナ
						modeCode = JISMODE.kana
						strCode = strCode + Multi_ByteWeight * 3    'シーケンスが合っていたのでJIS判定
						lngCounter = lngCounter + 2
						If fixFlag = True Then
							JudgeJIS = JUDGEFIX
							Exit Function
						End If
					ElseIf bytCode(lngCounter + 1) = &H24 And bytCode(lngCounter + 2) = &H40 Then      ' 漢字(旧仕様)
						modeCode = JISMODE.kanO
						strCode = strCode + Multi_ByteWeight * 3    'シーケンスが合っていたのでJIS判定
						lngCounter = lngCounter + 2
						If fixFlag = True Then
							JudgeJIS = JUDGEFIX
							Exit Function
						End If
					ElseIf bytCode(lngCounter + 1) = &H24 And bytCode(lngCounter + 2) = &H42 Then      ' 漢字(現在)
						modeCode = JISMODE.kanN
						strCode = strCode + Multi_ByteWeight * 3    'シーケンスが合っていたのでJIS判定
						lngCounter = lngCounter + 2
						If fixFlag = True Then
							JudgeJIS = JUDGEFIX
							Exit Function
						End If
					ElseIf bytCode(lngCounter + 1) = &H24 And bytCode(lngCounter + 2) = &H44 Then      ' 保留
						modeCode = JISMODE.kanH
						strCode = strCode + Multi_ByteWeight * 3    'シーケンスが合っていたのでJIS判定
						lngCounter = lngCounter + 2
						If fixFlag = True Then
							JudgeJIS = JUDGEFIX
							Exit Function
						End If
					End If
				End If
			Else
				' Non-escape bytes score only if they are valid in the current mode; anything else
				' adds 0.
				Select Case modeCode
					Case JISMODE.asci, JISMODE.roma, JISMODE.ctrl
						If bytCode(lngCounter) >= &H0 And bytCode(lngCounter) <= &H1F Or bytCode(lngCounter) = &H7F Then       ' 制御コード
							strCode = strCode + SingleByteWeight
						End If
						' ASCII, Romanモードのときは半角英数
						If bytCode(lngCounter) >= &H20 And bytCode(lngCounter) <= &H7E Then      ' 半角英数
							strCode = strCode + SingleByteWeight
						End If

					Case JISMODE.kana
						' In kana mode the single bytes 21–5F carry half-width kana and score 1
						' each.
						If bytCode(lngCounter) >= &H21 And bytCode(lngCounter) <= &H5F Then    ' 半角カナ
							strCode = strCode + SingleByteWeight
						End If

					Case JISMODE.kanO, JISMODE.kanN, JISMODE.kanH
						If lngCounter > UBound(bytCode) - 1 Then
						Else
							' In a kanji mode the current byte and the one after must both be
							' 21-7E. A match scores 4 and skips the following byte.
							If bytCode(lngCounter) >= &H21 And bytCode(lngCounter) <= &H7E And _
								   bytCode(lngCounter + 1) >= &H21 And bytCode(lngCounter + 1) <= &H7E Then  'ダブルバイト
								strCode = strCode + Multi_ByteWeight * 2   ' シーケンスが合っていて2Byte文字ならJIS判定
								lngCounter = lngCounter + 1
							End If
						End If

					Case Else
				End Select
			End If 'bytCode(lngCounter) = &H1B Then
		Next
		' Example: ESC $ B, one kanji pair, then ESC ( B is 8 bytes scoring 6+4+6 = 16, so
		' 16*100/16 = 100.
		JudgeJIS = strCode * 100 / ((lngCodeSize + 1) * 2)
	End Function
	''' <summary>
	''' Scores EUC-JP: 8E plus a byte A1–DF scores 4, 8F plus two bytes A1–FE scores 6, and two
	''' bytes A1–FE score 4; ASCII and control bytes score 1, others 0.
	''' </summary>
	Private Shared Function JudgeEUC(ByRef bytCode() As Byte, Optional ByVal fixFlag As Boolean = False) As Long
		Dim lngCounter As Integer
		Dim strCode As Long
		Dim lngCodeSize As Long = 999

		If lngCodeSize > UBound(bytCode) Then lngCodeSize = UBound(bytCode)

		For lngCounter = 0 To lngCodeSize
			If bytCode(lngCounter) = &H8E Then                    'EUCか、機種依存文字か
				If lngCounter > UBound(bytCode) - 1 Then
				Else
					If bytCode(lngCounter + 1) >= &HA1 And bytCode(lngCounter + 1) <= &HDF Then       ' EUCの半角カナ
						strCode = strCode + Multi_ByteWeight * 2  '2Byte文字でEUC判定された場合、漢字である可能性大
						lngCounter = lngCounter + 1
					End If
				End If

			ElseIf bytCode(lngCounter) = &H8F Then                   ' 3バイト文字
				If lngCounter > UBound(bytCode) - 2 Then
				Else
					If bytCode(lngCounter + 1) >= &HA1 And bytCode(lngCounter + 1) <= &HFE And _
								bytCode(lngCounter + 2) >= &HA1 And bytCode(lngCounter + 2) <= &HFE Then       '3Byte文字
						strCode = strCode + Multi_ByteWeight * 3  '3Byte文字でEUC判定された場合、漢字である可能性大
						' Skips the two trailing bytes of the three-byte form; example: 8F A1 A1
						' alone scores 6*100/6 = 100.
						lngCounter = lngCounter + 2
					End If
				End If

			ElseIf bytCode(lngCounter) >= &HA1 And bytCode(lngCounter) <= &HFE Then     ' EUCか
				If lngCounter > UBound(bytCode) - 1 Then
				Else
					If bytCode(lngCounter + 1) >= &HA1 And bytCode(lngCounter + 1) <= &HFE Then       'JISか、機種依存文字か
						strCode = strCode + Multi_ByteWeight * 2  '2Byte文字でEUC判定された場合、漢字である可能性大
						lngCounter = lngCounter + 1
					End If
				End If

			ElseIf bytCode(lngCounter) >= &H20 And bytCode(lngCounter) <= &H7E Then     ' 半角ASCII
				strCode = strCode + SingleByteWeight

			ElseIf bytCode(lngCounter) >= &H0 And bytCode(lngCounter) <= &H1F Or bytCode(lngCounter) = &H7F Then       ' 制御コード
				strCode = strCode + SingleByteWeight

			Else
			End If

		Next

		JudgeEUC = strCode * 100 / ((lngCodeSize + 1) * 2)

	End Function

	''' <summary>
	''' Scores UTF-16 little-endian by reading bytes in pairs and judging each unit by its high byte
	''' at lngCounter+1.
	''' </summary>
	Private Shared Function JudgeUNI(ByRef bytCode() As Byte, Optional ByVal fixFlag As Boolean = False) As Long
		Dim lngCounter As Integer
		Dim strCode As Long
		Dim lngCodeSize As Long = 999
		If lngCodeSize > UBound(bytCode) Then lngCodeSize = UBound(bytCode)

		For lngCounter = 0 To lngCodeSize
			' Because the loop steps two bytes at a time, FF FE is only detected at even offsets.
			If fixFlag = True And bytCode(lngCounter) = &HFF Then
				If lngCounter <= UBound(bytCode) - 1 Then
					If bytCode(lngCounter + 1) = &HFE Then
						JudgeUNI = JUDGEFIX
						Exit Function
					End If
				End If
			End If
			' A final odd byte has no high byte and is not scored.
			If lngCounter > UBound(bytCode) - 1 Then
			Else
				If bytCode(lngCounter + 1) = &H0 Then    'UNICODE
					strCode = strCode + Multi_ByteWeight * 2
				ElseIf bytCode(lngCounter + 1) >= 1 And bytCode(lngCounter + 1) <= &H33 Then      'UNICODE
					strCode = strCode + Multi_ByteWeight * 2
				ElseIf bytCode(lngCounter + 1) >= &H34 And bytCode(lngCounter + 1) <= &H4D Then      'UNICODE extend A
					' One high byte in any of the rejected ranges zeroes the score and ends the
					' scan, so the result is 0.
					strCode = 0
					Exit For
				ElseIf bytCode(lngCounter + 1) >= &H4E And bytCode(lngCounter + 1) <= &H9F Then           'UNICODE CJK
					strCode = strCode + Multi_ByteWeight * 2
				ElseIf bytCode(lngCounter + 1) >= &HA0 And bytCode(lngCounter + 1) <= &HAB Then
					strCode = 0
					Exit For
				ElseIf bytCode(lngCounter + 1) >= &HAC And bytCode(lngCounter + 1) <= &HD7 Then           'UNICODE hangul
					strCode = 0
					Exit For
				ElseIf bytCode(lngCounter + 1) >= &HD8 And bytCode(lngCounter + 1) <= &HDF Then           'UNICODE
					strCode = strCode + Multi_ByteWeight * 2
				ElseIf bytCode(lngCounter + 1) >= &HE0 And bytCode(lngCounter + 1) <= &HF7 Then           'UNICODE
					strCode = 0
					Exit For
				ElseIf bytCode(lngCounter + 1) >= &HF8 And bytCode(lngCounter + 1) <= &HFF Then           'UNICODE
					strCode = strCode + Multi_ByteWeight * 2
				End If
				' Every pair advances by two, whether or not its high byte matched a range.
				lngCounter = lngCounter + 1
			End If

		Next

		JudgeUNI = strCode * 100 / ((lngCodeSize + 1) * 2)
	End Function
	''' <summary>
	''' Scores UTF-7: '+' opens a Base64 run, and the closing '-' scores the whole run only if its
	''' length and trailing bits fit UTF-7; ASCII and control bytes outside a run score 1.
	''' </summary>
	Private Shared Function JudgeUTF7(ByRef bytCode() As Byte, Optional ByVal fixFlag As Boolean = False) As Long
		Dim lngCounter As Integer
		Dim strCode As Long
		Dim modside As Long
		Dim bytShift As Long
		Dim bytAppend As Long
		Dim bit As Long

		Dim strBase64 As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/"
		Dim CommandResult As Boolean
		Dim lngCodeSize As Long = 999
		If lngCodeSize > UBound(bytCode) Then lngCodeSize = UBound(bytCode)

		modside = 0
		For lngCounter = 0 To lngCodeSize
			If bytCode(lngCounter) = &H2B And CommandResult = False Then     ' '+' でBase64開始
				modside = 1
				CommandResult = True
			Else
				If bytCode(lngCounter) = &H2D Then                    ' '-' でBase64終了
					' A '-' outside a run scores 1, like other ASCII.
					If modside <= 0 Then
						modside = modside + 1
						strCode = strCode + modside * SingleByteWeight
					ElseIf modside = 1 Then
						modside = modside + 1
						strCode = strCode + modside * Multi_ByteWeight
					ElseIf modside >= 4 And bytAppend < 6 And ((InStr(strBase64, Chr(bytCode(lngCounter - 1))) - 1) And bit) = 0 Then        '余りのビットが0ならBase64
						modside = modside + 1
						strCode = strCode + modside * Multi_ByteWeight
					End If
					' Each '-' ends any open run, so a run too short or with nonzero leftover bits
					' scores nothing.
					modside = 0
					CommandResult = False
				Else
					If CommandResult = True Then                        'base64-mode
						If InStr(strBase64, Chr(bytCode(lngCounter))) > 0 Then
							' Example: modside 3 gives 18 bits, so bytShift 2, bytAppend 2 and
							' bit 3. The \ quotient drops its fraction.
							bytShift = modside * 6 \ 8
							bytAppend = modside * 6 - bytShift * 8
							bit = 2 ^ bytAppend - 1
							modside = modside + 1
						Else
							' A non-Base64 byte ends the run unscored, and that byte adds nothing
							' itself.
							modside = 0
							CommandResult = False
						End If
					ElseIf bytCode(lngCounter) >= &H20 And bytCode(lngCounter) <= &H7E Then     ' 半角ASCII
						strCode = strCode + SingleByteWeight
					ElseIf bytCode(lngCounter) >= &H0 And bytCode(lngCounter) <= &H1F Or bytCode(lngCounter) = &H7F Then       ' 制御コード
						strCode = strCode + SingleByteWeight
					End If
				End If
			End If
		Next

		JudgeUTF7 = strCode * 100 / ((lngCodeSize + 1) * 2)

	End Function

	''' <summary>
	''' Scores UTF-8: each well-formed lead byte plus its continuation bytes (80–BF) scores 2 per
	''' byte and is skipped as a unit; ASCII and control bytes score 1, others 0.
	''' </summary>
	Private Shared Function JudgeUTF8(ByRef bytCode() As Byte, Optional ByVal fixFlag As Boolean = False) As Long
		Dim lngCounter As Integer
		Dim strCode As Long
		Dim lngCodeSize As Long = 999

		If lngCodeSize > UBound(bytCode) Then lngCodeSize = UBound(bytCode)

		For lngCounter = 0 To lngCodeSize
			If fixFlag = True Then
				' With fixFlag, EF BB BF at any visited position in the sample returns JUDGEFIX.
				If bytCode(lngCounter) = &HEF Then
					If lngCounter <= UBound(bytCode) - 2 Then
						If bytCode(lngCounter + 1) = &HBB And bytCode(lngCounter + 2) = &HBF Then
							JudgeUTF8 = JUDGEFIX
							Exit Function
						End If
					End If
				End If
			End If
			' The masks are tested from the longest form down because any byte matching a longer
			' mask also matches every shorter one; for example, FC passes the F8, F0, E0 and C0
			' tests too.
			If (bytCode(lngCounter) And &HFC) = &HFC Then   ' 6バイト文字
				If lngCounter <= UBound(bytCode) - 5 Then
					If bytCode(lngCounter + 1) >= &H80 And bytCode(lngCounter + 1) <= &HBF And _
								bytCode(lngCounter + 2) >= &H80 And bytCode(lngCounter + 2) <= &HBF And _
								bytCode(lngCounter + 3) >= &H80 And bytCode(lngCounter + 3) <= &HBF And _
								bytCode(lngCounter + 4) >= &H80 And bytCode(lngCounter + 4) <= &HBF And _
								bytCode(lngCounter + 5) >= &H80 And bytCode(lngCounter + 5) <= &HBF Then
						strCode = strCode + 6 * Multi_ByteWeight
						lngCounter = lngCounter + 5
					End If
				End If

			ElseIf (bytCode(lngCounter) And &HF8) = &HF8 Then     ' 5バイト文字
				If lngCounter <= UBound(bytCode) - 4 Then
					If bytCode(lngCounter + 1) >= &H80 And bytCode(lngCounter + 1) <= &HBF And _
								bytCode(lngCounter + 2) >= &H80 And bytCode(lngCounter + 2) <= &HBF And _
								bytCode(lngCounter + 3) >= &H80 And bytCode(lngCounter + 3) <= &HBF And _
								bytCode(lngCounter + 4) >= &H80 And bytCode(lngCounter + 4) <= &HBF Then
						strCode = strCode + 5 * Multi_ByteWeight
						lngCounter = lngCounter + 4
					End If
				End If

			ElseIf (bytCode(lngCounter) And &HF0) = &HF0 Then     ' 4バイト文字
				If lngCounter <= UBound(bytCode) - 3 Then
					If bytCode(lngCounter + 1) >= &H80 And bytCode(lngCounter + 1) <= &HBF And _
								bytCode(lngCounter + 2) >= &H80 And bytCode(lngCounter + 2) <= &HBF And _
								bytCode(lngCounter + 3) >= &H80 And bytCode(lngCounter + 3) <= &HBF Then
						strCode = strCode + 4 * Multi_ByteWeight
						lngCounter = lngCounter + 3
					End If
				End If

			ElseIf (bytCode(lngCounter) And &HE0) = &HE0 Then     ' 3バイト文字
				If lngCounter <= UBound(bytCode) - 2 Then
					If bytCode(lngCounter + 1) >= &H80 And bytCode(lngCounter + 1) <= &HBF And _
								bytCode(lngCounter + 2) >= &H80 And bytCode(lngCounter + 2) <= &HBF Then
						' Example: one three-byte sequence scores 6, so 6*100/(3*2) = 100.
						strCode = strCode + 3 * Multi_ByteWeight
						lngCounter = lngCounter + 2
					End If
				End If

			ElseIf (bytCode(lngCounter) And &HC0) = &HC0 Then     ' 2バイト文字
				If lngCounter <= UBound(bytCode) - 1 Then
					If bytCode(lngCounter + 1) >= &H80 And bytCode(lngCounter + 1) <= &HBF Then
						strCode = strCode + 2 * Multi_ByteWeight
						lngCounter = lngCounter + 1
					End If
				End If

			ElseIf bytCode(lngCounter) >= &H20 And bytCode(lngCounter) <= &H7E Then    ' 1バイト文字
				strCode = strCode + SingleByteWeight

			ElseIf bytCode(lngCounter) >= &H0 And bytCode(lngCounter) <= &H1F Or bytCode(lngCounter) = &H7F Then       ' 制御コード
				strCode = strCode + SingleByteWeight

			Else
			End If
		Next

		' A sequence starting near index 999 may use bytes beyond the sample, which the divisor
		' does not count.
		JudgeUTF8 = strCode * 100 / ((lngCodeSize + 1) * 2)

       End Function
   End Class
