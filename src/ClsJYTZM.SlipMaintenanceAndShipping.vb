' Keeps the JYTZM order-line rows of one slip up to date and builds the lists that read from them.
' Key fields such as the slip key mudtKey are shared with the rest of the partial class. The save
' pass walks mudtM line by line and inserts, updates or deletes each row. It counts successes in
' mintIns_Co, mintUpd_Co and mintDel_Co and writes one log line at the end. The other methods
' build a statement in the shared mstrSQL and run it with FncSQL_Write_Exec_No,
' FncSQL_DataTable_EXEC or fncSQL_Read_Exec. The keyed UPDATEs and the slip check read mudtKey, so
' the caller must set it first.
Imports clsCommDB
Imports System.Data
Imports Oracle.DataAccess.Client
Imports Microsoft.VisualBasic
Partial Public Class ClsJYTZM

    '<-------得意先コード 2015/04/15---
    ''>-------得意先コード  ブロック　まで                 

    '-----------------------------------------------------2017/05/08
    '-----------------------------------------------------2017/05/08

    Private Function FncJYTZM_Delete_SUB(ByVal intLine As Integer) As Boolean
        ' Starts as True and turns False only when the statement from subMakeSQL_Delete_M fails.
        ' FncJYTZM_Update_Syori_Main stops its loop on that False.
        FncJYTZM_Delete_SUB = True


        ' True marks this per-line call, while FncJYTZM_Delete_SEQ passes False with its line
        ' index to the same builder.
        Call subMakeSQL_Delete_M(True, intLine)

        If FncSQL_Write_Exec_No() = True Then

            ' mintDel_Co moves only after a successful write, so the logged count leaves out
            ' failed deletes.
            mintDel_Co = mintDel_Co + 1

        Else

            FncJYTZM_Delete_SUB = False

        End If

    End Function


    '******************************************************************************
    '機　能：関数(Fnc)
    '引　数：
    '返り値：
    '備　考：
    '******************************************************************************
    Public Function FncJYTZM_Delete_Syori_SEQ() As Boolean
        FncJYTZM_Delete_Syori_SEQ = True

        Dim intLine As Integer
        ' intLine is never assigned here, so FncJYTZM_Delete_SEQ receives its default of 0.
        If FncJYTZM_Delete_SEQ(intLine) = True Then

        Else
            FncJYTZM_Delete_Syori_SEQ = False

        End If

        ' The log is written only after a successful delete. mintDel_Co is not reset here, so the
        ' log reports whatever the counter already held plus this delete.
        If FncJYTZM_Delete_Syori_SEQ = True Then

            ' ***** 更新終了 *****  
            Call mobjcommDB.psbログ出力("clsJYTZM ,受注登録  ,受注日付 : " & Format(mudtKey.intS_DATE, "0000/00/00") & " ,受注店舗 : " & mudtKey.intTENPO & " ,受注連番 : " & mudtKey.intSEQ & " ,担当者 : " & Format(mlngTANTO, "#############0") & " ," & mintDel_Co & "件削除登録しました。")
        End If

    End Function

    Private Function FncJYTZM_Delete_SEQ(ByVal intLine As Integer) As Boolean
        FncJYTZM_Delete_SEQ = True

        ' False asks subMakeSQL_Delete_M for the other statement form than FncJYTZM_Delete_SUB
        ' uses. As there, the counter moves only on success.
        Call subMakeSQL_Delete_M(False, intLine)

        If FncSQL_Write_Exec_No() = True Then

            mintDel_Co = mintDel_Co + 1

        Else

            FncJYTZM_Delete_SEQ = False

        End If


    End Function

    '******************************************************************************
    '機　能：関数(Fnc)
    '引　数：
    '返り値：
    '備　考：
    '******************************************************************************
    Public Function FncJYTZM_DATA_Get_Main() As Boolean

        ' mintMax is read only after FncJYTZM_Data_Get returns True, so mintM_Raed_Max keeps its
        ' old value when the read fails.
        If FncJYTZM_Data_Get() = True Then
            'Mainの数を保持

            mintM_Raed_Max = mintMax

            FncJYTZM_DATA_Get_Main = True

        Else
            FncJYTZM_DATA_Get_Main = False

        End If

    End Function

    '******************************************************************************
    '機　能：関数(Fnc)
    '引　数：
    '返り値：
    '備　考：
    '******************************************************************************
    Public Function FncJYTZM_Update_Syori_Main() As Boolean

        FncJYTZM_Update_Syori_Main = True

        Dim intLine As Integer                                                  'ループカウンタ

        ' ReDim without Preserve clears the previous run's entries. It gives indices 0 to 1000,
        ' which covers line numbers up to 1000.
        ReDim mintudtGyo(1000)

        '********************** 各行に対して更新を行う処理*********************
        For intLine = 1 To mintM_udt_Max

            '更新処理
            If mudtM(intLine).intGYO > 0 Then
                ' Lines with intGYO above 0 already exist, so they are updated, or deleted when
                ' intchkDelete is set. Lines with intGYO of 0 or less are new and are inserted,
                ' but a new line already flagged for delete is skipped without any write.
                If mudtM(intLine).intchkDelete = 0 Then
                    '新規データ以外は行数をクリア

                    mudtM(intLine).intBGYO = 0

                    ' On any failed write the loop exits, and the lines handled before it have
                    ' already been written. The result False also suppresses the summary log.
                    If FncJYTZM_Update_SUB(intLine) = True Then

                    Else

                        FncJYTZM_Update_Syori_Main = False
                        Exit For
                    End If

                Else

                    If FncJYTZM_Delete_SUB(intLine) = True Then

                    Else

                        FncJYTZM_Update_Syori_Main = False
                        Exit For
                    End If

                End If
            Else
                '追加処理
                If mudtM(intLine).intchkDelete = 0 Then

                    ' New lines are numbered after the last line number. For example, with
                    ' mintLast_GYO at 5, two new lines get intGYO 6 and 7, and mintLast_GYO ends
                    ' at 7.
                    mintLast_GYO = mintLast_GYO + 1
                   
                    '新規データ以外は行数をクリア
                    mudtM(intLine).intGYO = mintLast_GYO
                    mudtM(intLine).intBGYO = 0

                    If FncJYTZM_Insert_SUB(intLine) = True Then

                    Else

                        FncJYTZM_Update_Syori_Main = False
                        Exit For
                    End If

                End If
            End If


        Next

        '********************** 各行に対して更新を行う処理 E N D ****************

        If FncJYTZM_Update_Syori_Main = True Then

            ' Written only when every line succeeded. It reports the insert, update and delete
            ' counters as they stand after the loop.
            Call mobjcommDB.psbログ出力("clsJYTZM ,受注登録  ,受注日付 : " & Format(mudtKey.intS_DATE, "0000/00/00") & " ,受注店舗 : " & mudtKey.intTENPO & " ,受注連番 : " & mudtKey.intSEQ & " ,担当者 : " & Format(mlngTANTO, "#############0") & " ," & mintIns_Co & "件追加登録しました。 ," & mintUpd_Co & "件変更登録しました。 ," & mintDel_Co & "件削除登録しました。")

        End If

    End Function

    Private Function FncJYTZM_Update_SUB(ByVal intLine As Integer) As Boolean

        FncJYTZM_Update_SUB = True

        '空行処理以外

        subMakeSQL_UpDate_M(intLine)
        If FncSQL_Write_Exec_No() = True Then
            ' mintudtGyo is filled only for updated lines, indexed by their position in mudtM.
            ' Inserted, deleted and skipped positions stay 0.
            mintudtGyo(intLine) = mudtM(intLine).intGYO
            mintUpd_Co = mintUpd_Co + 1

        Else

            FncJYTZM_Update_SUB = False

        End If

    End Function
    '******************************************************************************
    '機　能：関数(Fnc) 予約一覧表 出力データ取得
    '引　数：dtbTable  取得したデータの返却先
    '返り値：True    ：取得成功
    '       ：False   ：取得失敗
    '******************************************************************************
    Public Function Fnc予約一覧表_Data_Get(ByRef dtbTable As DataTable) As Boolean
        Dim intI As Integer

        ' Starts as True, and only a -1 from FncSQL_DataTable_EXEC turns it False. Any other value
        ' counts as success.
        Fnc予約一覧表_Data_Get = True


        mstrSQL = ""

        'SELECT句作成
        mstrSQL = mstrSQL & Fnc予約一覧表SQL_ITEM()
        'FROM句作成
        mstrSQL = mstrSQL & Fnc予約一覧表SQL_From(True)
        'WHERE句作成
        mstrSQL = mstrSQL & Fnc予約一覧表SQL_WHERE()


        ' SQL実行
        intI = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)


        If intI = -1 Then
            Fnc予約一覧表_Data_Get = False
            Exit Function
        End If

    End Function

    '******************************************************************************
    '機　能：関数(Fnc) 予約一覧表 出力データ取得（予約なしの行も含む）
    '引　数：dtbTable  取得したデータの返却先
    '返り値：True    ：取得成功
    '       ：False   ：取得失敗
    '******************************************************************************
    Public Function Fnc予約一覧表_Data_GetAll(ByRef dtbTable As DataTable) As Boolean
        Dim intI As Integer

        Fnc予約一覧表_Data_GetAll = True


        mstrSQL = ""

        'SELECT句作成
        mstrSQL = mstrSQL & Fnc予約一覧表SQL_ITEM()
        'FROM句作成
        mstrSQL = mstrSQL & Fnc予約一覧表SQL_From(False)
        'WHERE句作成
        mstrSQL = mstrSQL & Fnc予約一覧表SQL_WHERE()


        ' SQL実行
        intI = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)


        If intI = -1 Then
            Fnc予約一覧表_Data_GetAll = False
            Exit Function
        End If

    End Function
    ''' <summary>
    ''' Returns only the column list. A FROM clause from Fnc予約一覧表SQL_From must follow it directly.
    ''' </summary>
    Private Function Fnc予約一覧表SQL_ITEM() As String
        Fnc予約一覧表SQL_ITEM = ""

        Fnc予約一覧表SQL_ITEM = Fnc予約一覧表SQL_ITEM & " SELECT "
        ' COALESCE turns the NULLs of an unmatched outer join into 0 or a blank. An unmatched
        ' reservation therefore shows TENPO and YKOSU as 0.
        Fnc予約一覧表SQL_ITEM = Fnc予約一覧表SQL_ITEM & "   COALESCE(B.DENP, 0) AS YSYODENP "                  '取得（NVL）
        Fnc予約一覧表SQL_ITEM = Fnc予約一覧表SQL_ITEM & "   , COALESCE(B.SDATE, 0) AS S_DATE "                 '取得（NVL）
        Fnc予約一覧表SQL_ITEM = Fnc予約一覧表SQL_ITEM & "   , COALESCE(A.TENPO, 0) AS TENPO "                  '取得（NVL）
        Fnc予約一覧表SQL_ITEM = Fnc予約一覧表SQL_ITEM & "   , COALESCE(A.KOSU, 0) AS YKOSU "               '取得（NVL）
        Fnc予約一覧表SQL_ITEM = Fnc予約一覧表SQL_ITEM & "   , COALESCE(B.KOSU, 0) AS SKOSU "                 '取得（NVL）
        Fnc予約一覧表SQL_ITEM = Fnc予約一覧表SQL_ITEM & "   , COALESCE(B.EDATE, 0) AS EDATE "               '取得（NVL）
        Fnc予約一覧表SQL_ITEM = Fnc予約一覧表SQL_ITEM & "   , COALESCE(B.CD, 0) AS SYOHNCD "                '取得（NVL）
        Fnc予約一覧表SQL_ITEM = Fnc予約一覧表SQL_ITEM & "   , COALESCE(B.NM, ' ') AS SYOHNNM "            '取得（NVL）
        Fnc予約一覧表SQL_ITEM = Fnc予約一覧表SQL_ITEM & "   , COALESCE(B.COLOR, ' ') AS COLOR "           '取得（NVL）
        Fnc予約一覧表SQL_ITEM = Fnc予約一覧表SQL_ITEM & "   , COALESCE(B.HINBAN, ' ') AS HINBAN "                 '取得（NVL）


    End Function

    Private Function Fnc予約一覧表SQL_From(ByVal isInner As Boolean) As String
        Fnc予約一覧表SQL_From = ""

        Fnc予約一覧表SQL_From = Fnc予約一覧表SQL_From & " FROM "
        Fnc予約一覧表SQL_From = Fnc予約一覧表SQL_From & "   YSYO_M B "
        If (isInner) Then
            Fnc予約一覧表SQL_From = Fnc予約一覧表SQL_From & "   INNER JOIN JYTZM A "
        Else
            Fnc予約一覧表SQL_From = Fnc予約一覧表SQL_From & "   LEFT JOIN JYTZM A "
        End If
        ' These filters sit in ON rather than WHERE. With the LEFT JOIN, a reservation whose order
        ' lines are all deleted or of another kind is then still returned, just with empty A
        ' columns.
        Fnc予約一覧表SQL_From = Fnc予約一覧表SQL_From & "     ON A.KAISYA = B.KAISYA "
        Fnc予約一覧表SQL_From = Fnc予約一覧表SQL_From & "     AND A.YSYODENP = B.DENP "
        Fnc予約一覧表SQL_From = Fnc予約一覧表SQL_From & "     AND A.DELDATE = 0 "
        Fnc予約一覧表SQL_From = Fnc予約一覧表SQL_From & "     AND A.KUBN = 2 "
        Fnc予約一覧表SQL_From = Fnc予約一覧表SQL_From & "     AND A.MKUBN IN (0, 1) "


    End Function

    Private Function Fnc予約一覧表SQL_WHERE() As String
        Fnc予約一覧表SQL_WHERE = ""

        Fnc予約一覧表SQL_WHERE = Fnc予約一覧表SQL_WHERE & " WHERE "
        ' Company and live reservations are always required. The date and product filters below
        ' are added only when their range is narrower than the default.
        Fnc予約一覧表SQL_WHERE = Fnc予約一覧表SQL_WHERE & "   B.KAISYA = " & mintKaisya
        Fnc予約一覧表SQL_WHERE = Fnc予約一覧表SQL_WHERE & "   AND B.DELDATE = 0 "

        '予約日（日）
        If gintSDate_S = 0 And gintSDate_E = 99999999 Then

        ElseIf gintSDate_S = gintSDate_E Then
            ' Reached when the range is not the full 0 to 99999999 default and start equals end,
            ' so a single day gives a plain equality test.
            Fnc予約一覧表SQL_WHERE = Fnc予約一覧表SQL_WHERE & "   AND B.SDATE =  " & gintSDate_S
        Else
            ' For example, a start of 20170501 and an end of 20170531 append "AND B.SDATE BETWEEN
            ' 20170501 AND 20170531". A start of 0 with a smaller end also lands here.
            Fnc予約一覧表SQL_WHERE = Fnc予約一覧表SQL_WHERE & "   AND B.SDATE  BETWEEN " & (gintSDate_S) & " AND " & (gintSDate_E)
        End If

        ''<------２０１７／０５／０８
        If glngSyohn_S = 0 And glngSyohn_E = 9999999999999 Then

        ElseIf glngSyohn_S = glngSyohn_E Then
            ' Same pattern as the date range: 0 to 9999999999999 adds no filter, and equal bounds
            ' give one product code.
            Fnc予約一覧表SQL_WHERE = Fnc予約一覧表SQL_WHERE & "   AND B.CD =  " & glngSyohn_S
        Else
            ' Any other pair is passed to BETWEEN as given, with both ends inclusive.
            Fnc予約一覧表SQL_WHERE = Fnc予約一覧表SQL_WHERE & "   AND B.CD  BETWEEN " & (glngSyohn_S) & " AND " & (glngSyohn_E)
        End If

    End Function

    '******************************************************************************
    '機　能：関数(Fnc)
    '引　数：
    '返り値：
    '備　考：
    '******************************************************************************
    Public Function FncJYTZM_F7205MK_Get(ByRef dtbTable As DataTable) As Boolean
        Dim intI As Integer

        FncJYTZM_F7205MK_Get = True

        mstrSQL = ""

        ' Lists shipped lines that have an order date but no recorded date, for the store,
        ' shipping-date, customer, supplier and BKKUBN ranges. Unlike the reservation list, every
        ' range here is always applied.
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "   NVL(D.NM      ,' ')  AS KYAKUNM "     '得意先
        mstrSQL = mstrSQL & "  ,NVL(A.KYAKU   ,0  )  AS KYAKU "       '得意先                    
        mstrSQL = mstrSQL & "  ,NVL(A.SEQ     ,0 )   AS SEQ "          '連番
        mstrSQL = mstrSQL & "  ,NVL(A.GYO     ,0 )   AS GYO "         '行
        mstrSQL = mstrSQL & "  ,NVL(E.NM      ,' ')  AS CCDNM "       '発注元
        mstrSQL = mstrSQL & "  ,NVL(A.DEDATE   ,0 )  AS DEDATE "       '出荷済日付
        ' MIXANBN is read under the name TADATE. FncJYTZM_DCSVDATE_UP_Row writes it back from that
        ' same column name.
        mstrSQL = mstrSQL & "  ,NVL(A.MIXANBN  ,0 )  AS TADATE "       '【２】確定日付ＭＩＸ案分時（２００９／１２／２１追加）
        mstrSQL = mstrSQL & "  ,NVL(A.JAN     ,0  )  AS JAN "          '商品
        mstrSQL = mstrSQL & "  ,NVL(B.NM      ,' ')  AS JANNM "       '商品名
        mstrSQL = mstrSQL & "  ,NVL(A.DENP    ,0 )   AS DENP "        '伝票番号
        mstrSQL = mstrSQL & "  ,NVL(A.DEKOSU  ,0  )  AS KOSU  "       '個数
        ' DELGO is always 1 for rows from this query. Passing such a row to
        ' FncJYTZM_DCSVDATE_UP_Row therefore always sets DCSVDATE and ENDFLAG.
        mstrSQL = mstrSQL & "  ,NVL(1         ,0 )   AS DELGO "       '出荷行
        mstrSQL = mstrSQL & "  ,NVL(A.CCD     ,0  )  AS CCD "         '開発元＃２
        mstrSQL = mstrSQL & "  ,NVL(A.TENPO   ,0 )   AS TENPO "       '店舗
        mstrSQL = mstrSQL & "  ,NVL(A.S_DATE  ,0 )   AS SDATE "       '作成日付
        mstrSQL = mstrSQL & "  ,NVL(A.SONOTA1 ,0 )   AS SONOTA1 "     '商品 2015/04/20
        mstrSQL = mstrSQL & "  ,NVL(A.SONOTA2 ,0 )   AS SONOTA2 "     '商品 2015/04/20
        mstrSQL = mstrSQL & "  ,NVL(A.UKIN    ,0 )   AS UKIN "         '受注金額
        mstrSQL = mstrSQL & "  ,NVL(A.UDATE   ,0 )   AS UDATE "        '受注日付
        mstrSQL = mstrSQL & " FROM JYTZM A , SYOHN B , KMF D , KMF E"
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       A.KAISYA  = " & mintKaisya
        ' Together these conditions pick live base lines that are shipped but not yet recorded or
        ' ended. Once a line is marked by FncJYTZM_DCSVDATE_UP_Row, it no longer matches.
        mstrSQL = mstrSQL & "   AND A.BGYO    = 0 "
        mstrSQL = mstrSQL & "   AND A.DELDATE = 0 "
        mstrSQL = mstrSQL & "   AND A.ENDFLAG  = 0 "    '出荷済
        mstrSQL = mstrSQL & "   AND A.DEDATE   > 0 "    '出荷済日が入っている
        mstrSQL = mstrSQL & "   AND A.DCSVDATE = 0 "    '計上日付未入力
        mstrSQL = mstrSQL & "   AND A.UDATE   > 0 "   '受注日付が入っている
        mstrSQL = mstrSQL & "   AND A.TENPO   BETWEEN " & gintTenpo_S & " AND " & gintTenpo_E
        mstrSQL = mstrSQL & "   AND A.DEDATE  BETWEEN " & gintSDate_S & " AND " & gintSDate_E
        mstrSQL = mstrSQL & "   AND A.KYAKU   BETWEEN " & mlngKyakuFrom & " AND " & mlngKyakuTo
        mstrSQL = mstrSQL & "   AND A.CCD   BETWEEN " & mlngCcdFrom & " AND " & mlngCcdTo
        ' D is outer-joined, but this test has no (+). A line whose customer has no KMF row gets
        ' NULL here, fails BETWEEN and is dropped.
        mstrSQL = mstrSQL & "   AND D.BKKUBN BETWEEN " & mIntBkkubnFrom & " AND " & mIntBkkubnTo
        mstrSQL = mstrSQL & "   AND A.KAISYA = B.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.TENPO  = B.TENPO(+) "
        mstrSQL = mstrSQL & "   AND A.JAN    = B.CD(+) "
        mstrSQL = mstrSQL & "   AND A.KAISYA = D.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.KYAKU  = D.CCD(+) "
        mstrSQL = mstrSQL & "   AND A.KAISYA = E.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.CCD    = E.CCD(+) "
        ' SEQ and GYO are the output aliases. Lines are sorted by serial and line only, so equal
        ' serials from different dates or stores fall together.
        mstrSQL = mstrSQL & " ORDER BY SEQ , GYO "

        intI = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)


        If intI = -1 Then
            FncJYTZM_F7205MK_Get = False
            Exit Function
        End If

    End Function

    '******************************************************************************
    '機　能：
    '引　数：
    '返り値：
    '******************************************************************************
    Public Function FncJYTZM_DCSVDATE_UP_Row(ByVal Row As DataRow) As Boolean

        '出荷済みフラグ更新
        FncJYTZM_DCSVDATE_UP_Row = True

        ' Values come from Row, but the target row is chosen by mudtKey. The caller must load
        ' mudtKey with that row's key before each call.
        mstrSQL = " UPDATE JYTZM SET "
        mstrSQL = mstrSQL & "  DEDATE  = " & CInt(Row("DEDATE"))
        mstrSQL = mstrSQL & " ,MIXANBN = " & CInt(Row("TADATE"))
        ' A DELGO of 1 marks the line as recorded and ended, which takes it out of later
        ' FncJYTZM_F7205MK_Get results. Any other value updates only DEDATE, MIXANBN and the audit
        ' columns.
        If CInt(Row("DELGO")) = 1 Then
            ' Format(Now, ...) reads the clock on its own. Around midnight DCSVDATE can come from
            ' another day than KOSDATE.
            mstrSQL = mstrSQL & " ,DCSVDATE = " & Format(Now, "yyyyMMdd")
            mstrSQL = mstrSQL & " ,ENDFLAG = 1 "
        End If

        mstrSQL = mstrSQL & " ,HENDATE = " & Format(Now, "yyyyMMdd")
        ' One captured time is used for both KOSDATE and KOSTIME, so the date and time stamps
        ' always belong to the same moment.
        Dim dtmNow As Date = Now
        mstrSQL = mstrSQL & " ,KOSDATE = " & Format(dtmNow, "yyyyMMdd")
        mstrSQL = mstrSQL & " ,KOSTIME = " & Format(dtmNow, "HHmmss")
        ' Single quotes are doubled so the program id stays one SQL string literal.
        mstrSQL = mstrSQL & " ,PGMID   = '" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,TNMTNO  = " & mintTNMTNO


        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & "   AND GYO    = " & mudtKey.intGyo
        ' Only base lines with BGYO 0 are touched, which matches the rows the listing queries
        ' return.
        mstrSQL = mstrSQL & "   AND BGYO   = 0 "

        If FncSQL_Write_Exec_No() = False Then
            FncJYTZM_DCSVDATE_UP_Row = False
            Exit Function
        End If

    End Function

    '******************************************************************************
    '機　能：関数(Fnc)
    '引　数：
    '返り値：
    '備　考：
    '******************************************************************************
    Public Function Fnc出荷取得(ByRef dtbTable As DataTable) As Boolean
        Dim intI As Integer

        Fnc出荷取得 = True

        mstrSQL = ""

        ' mstrSQL is rebuilt from scratch by sub出荷取得SQL_Read. A -1 from execution means failure.
        Call sub出荷取得SQL_Read()

        intI = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)

        If intI = -1 Then
            Fnc出荷取得 = False
            Exit Function
        End If

    End Function
    '******************************************************************************
    '機　能：サブルーチン（作成）
    '引　数：
    '返り値：
    '備　考：
    '******************************************************************************
    Private Sub sub出荷取得SQL_Read()

        mstrSQL = ""

        mstrSQL = mstrSQL & "  SELECT "
        mstrSQL = mstrSQL & "   NVL(J.JSDATE   ,0 ) AS SDATE  " '作成日付 
        mstrSQL = mstrSQL & "  ,NVL(J.JSEQ     ,0 ) AS SEQ    " '連番   
        mstrSQL = mstrSQL & "  ,NVL(J.JDENP    ,0 ) AS DENP   " '伝票番号
        mstrSQL = mstrSQL & "  ,NVL(J.JTENPO   ,0 ) AS TENPO  " '店舗   
        mstrSQL = mstrSQL & "  ,NVL(J.JKYAKU   ,0 ) AS KYAKU  " '得意先  
        mstrSQL = mstrSQL & "  ,NVL(J.JCCD     ,0 ) AS CCD    " '開発元  
        mstrSQL = mstrSQL & "  ,NVL(J.JGYO     ,0 ) AS GYO    " '行     
        mstrSQL = mstrSQL & "  ,NVL(J.JJAN     ,0 ) AS JAN    " 'ＪＡＮ   
        mstrSQL = mstrSQL & "  ,NVL(J.JKOSU    ,0 ) AS KOSU   " '個数    
        mstrSQL = mstrSQL & "  ,NVL(C.TEIKA    ,0 ) AS DKIN   " '定価    
        mstrSQL = mstrSQL & "  ,NVL(J.JUKIN    ,0 ) AS UKIN   " '受上金額 2015/04/20
        mstrSQL = mstrSQL & "  ,NVL(J.JUKINS   ,0 ) AS UKINS  " '送料       
        mstrSQL = mstrSQL & "  ,NVL(J.JEDATE   ,0 ) AS EDATE  " '未納日
        mstrSQL = mstrSQL & "  ,NVL(J.JDEKOSU   ,0 ) AS SIKOSU  " '出荷個数
        mstrSQL = mstrSQL & "  ,NVL(B.NM      ,' ') AS CNM " '開発元
        mstrSQL = mstrSQL & "  ,NVL(C.NM      ,' ') AS JNM " '商品
        mstrSQL = mstrSQL & "  ,NVL(D.NM      ,' ') AS KNM " '得意先
        mstrSQL = mstrSQL & "  ,NVL(C.BUMON   ,0  ) AS BUMON "         '部門
        mstrSQL = mstrSQL & "  ,NVL(C.URITAX  ,0  ) AS URITAX "         '売上時税率
        mstrSQL = mstrSQL & "  ,NVL(C.KIKAKU    ,' ') AS KIKAKU "       '規格 2015/04/20
        mstrSQL = mstrSQL & "  ,NVL(B.SYOKAISYA ,0  ) AS SYOKAISYA " '依託
        mstrSQL = mstrSQL & " FROM            KMF B , SYOHN C , KMF D , "
        ' The inner query picks live base lines of kind 1 that have an EDATE. They must also have
        ' no order date, no shipped or recorded date, and SENDFLAG and ENDFLAG still 0.
        mstrSQL = mstrSQL & " ( SELECT "
        mstrSQL = mstrSQL & "   NVL(Z.S_DATE  ,0 ) AS JSDATE  " '作成日付 
        mstrSQL = mstrSQL & "  ,NVL(Z.SEQ     ,0 ) AS JSEQ    " '連番   
        mstrSQL = mstrSQL & "  ,NVL(Z.DENP    ,0 ) AS JDENP   " '伝票番号
        mstrSQL = mstrSQL & "  ,NVL(Z.KYAKU   ,0 ) AS JKYAKU  " '得意先  
        mstrSQL = mstrSQL & "  ,NVL(Z.CCD     ,0 ) AS JCCD    " '開発元  
        mstrSQL = mstrSQL & "  ,NVL(Z.GYO     ,0 ) AS JGYO    " '行     
        mstrSQL = mstrSQL & "  ,NVL(Z.JAN     ,0 ) AS JJAN    " 'ＪＡＮ   
        mstrSQL = mstrSQL & "  ,NVL(Z.KOSU    ,0 ) AS JKOSU   " '個数    
        mstrSQL = mstrSQL & "  ,NVL(Z.NOKOSU    ,0 ) AS JDEKOSU   " '出荷個数    
        mstrSQL = mstrSQL & "  ,NVL(Z.DKIN    ,0 ) AS JDKIN   " '出荷金額    
        mstrSQL = mstrSQL & "  ,NVL(Z.UKIN    ,0 ) AS JUKIN   " '受上金額 2015/04/20
        mstrSQL = mstrSQL & "  ,NVL(Z.UKINS   ,0 ) AS JUKINS  " '送料      
        mstrSQL = mstrSQL & "  ,NVL(Z.HDATE   ,0 ) AS JHDATE  " '発生日付  
        mstrSQL = mstrSQL & "  ,NVL(Z.HADENP  ,0 ) AS JHADENP " '発生伝票    
        mstrSQL = mstrSQL & "  ,NVL(Z.HAGYO   ,0 ) AS JHAGYO  " '発生行
        mstrSQL = mstrSQL & "  ,NVL(Z.TENPO   ,0 ) AS JTENPO  " '店舗
        mstrSQL = mstrSQL & "  ,NVL(Z.EDATE   ,0 ) AS JEDATE  " '未納日
        mstrSQL = mstrSQL & " FROM JYTZM Z "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       Z.KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND Z.BGYO   =  0 "
        mstrSQL = mstrSQL & "   AND Z.DELDATE = 0 "
        mstrSQL = mstrSQL & "   AND Z.EDATE   > 0 "
        mstrSQL = mstrSQL & "   AND Z.UDATE   = 0 "
        mstrSQL = mstrSQL & "   AND Z.SENDFLAG = 0 "
        mstrSQL = mstrSQL & "   AND Z.DEDATE   = 0 "
        mstrSQL = mstrSQL & "   AND Z.DCSVDATE = 0 "
        mstrSQL = mstrSQL & "   AND Z.ENDFLAG  = 0 "
        mstrSQL = mstrSQL & "   AND Z.ENDFLAG = 0 "
        mstrSQL = mstrSQL & "   AND Z.KUBN    = 1 "
        mstrSQL = mstrSQL & "   AND Z.TENPO BETWEEN " & mintTenpoFrom & " AND " & mintTenpoTo
        mstrSQL = mstrSQL & "   AND Z.CCD   BETWEEN " & mlngKyakuFrom & " AND " & mlngKyakuTo ''  2015/04/17
        mstrSQL = mstrSQL & " ) J "
        ' The company number is put in as a literal on the master side. The (+) outer joins keep
        ' order lines whose supplier, product or customer has no master row, and their names then
        ' come back as a blank.
        mstrSQL = mstrSQL & " WHERE " & mintKaisya & " = B.KAISYA(+) "
        mstrSQL = mstrSQL & " AND J.JCCD    = B.CCD(+) "
        mstrSQL = mstrSQL & " AND " & mintKaisya & " = C.KAISYA(+) "
        mstrSQL = mstrSQL & " AND J.JTENPO  = C.TENPO(+) "
        mstrSQL = mstrSQL & " AND J.JJAN    = C.CD(+) "
        mstrSQL = mstrSQL & " AND " & mintKaisya & " = D.KAISYA(+) "
        mstrSQL = mstrSQL & " AND J.JKYAKU  = D.CCD(+) "

    End Sub
    '******************************************************************************
    '機　能：関数(更新)
    '引　数：
    '返り値：TRUE  - 更新成功
    '       ：FALSE - 更新失敗
    '備　考：
    '******************************************************************************
    Public Function FncJYTZM_ENDFLAG_UP() As Boolean

        '出荷済みフラグ＝１
        FncJYTZM_ENDFLAG_UP = True

        mstrSQL = " UPDATE JYTZM SET "
        ' Setting SENDFLAG to 1 removes the line from the sub出荷取得SQL_Read list and from
        ' FncSEQ_SIIRE_ALL_Check.
        mstrSQL = mstrSQL & "  SENDFLAG = 1 "

        ' HENDATE reads the clock apart from dtmNow, so across midnight it can differ from
        ' KOSDATE.
        mstrSQL = mstrSQL & " ,HENDATE = " & Format(Now, "yyyyMMdd")
        Dim dtmNow As Date = Now
        mstrSQL = mstrSQL & " ,KOSDATE = " & Format(dtmNow, "yyyyMMdd")
        mstrSQL = mstrSQL & " ,KOSTIME = " & Format(dtmNow, "HHmmss")
        mstrSQL = mstrSQL & " ,PGMID   = '" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,TNMTNO  = " & mintTNMTNO


        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & "   AND GYO    = " & mudtKey.intGyo
        mstrSQL = mstrSQL & "   AND BGYO   = 0 "

        If FncSQL_Write_Exec_No() = False Then
            FncJYTZM_ENDFLAG_UP = False
            Exit Function
        End If

    End Function
    '******************************************************************************
    '機　能：関数(Fnc)
    '引　数：
    '返り値：
    '備　考：
    '******************************************************************************
    Public Function FncSEQ_SIIRE_ALL_Check() As Integer

        FncSEQ_SIIRE_ALL_Check = 0

        mstrSQL = ""

        mstrSQL = " SELECT "
        ' MIN over the unsent lines of one slip gives a nonzero result only when every such line
        ' has an EDATE. For example, EDATEs of 20170510 and 0 give 0, while 20170510 and 20170512
        ' give 20170510.
        mstrSQL = mstrSQL & "  MIN(NVL(EDATE   ,0 )) AS EDATE "
        mstrSQL = mstrSQL & " FROM JYTZM "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND BGYO   =  0 "
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & "   AND SENDFLAG = 0 "
        mstrSQL = mstrSQL & " GROUP BY S_DATE , TENPO , SEQ "

        '複数行Read

        If fncSQL_Read_Exec() = True AndAlso mdrdMate.Read() Then
            ' The key fixes one slip, so there is at most one row. With no row, 0 is returned.
            FncSEQ_SIIRE_ALL_Check = CInt(mdrdMate!EDATE)


        End If

        ' The shared reader is closed whether or not a row was read, so the next read through
        ' mdrdMate starts from a closed reader.
        If Not (mdrdMate Is Nothing) Then mdrdMate.Close()

    End Function
    '******************************************************************************
    '機　能：関数(Fnc)
    '引　数：
    '返り値：
    '備　考：
    '******************************************************************************
    Public Function Fnc出荷取得_F1405MK(ByRef dtbTable As DataTable) As Boolean
        Dim intI As Integer

        Fnc出荷取得_F1405MK = True

        mstrSQL = ""

        ' Runs whatever mstrSQL holds after sub出荷取得SQL_Read_F1405MK returns. As in Fnc出荷取得, only
        ' -1 counts as failure.
        Call sub出荷取得SQL_Read_F1405MK()

        intI = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)

        If intI = -1 Then
            Fnc出荷取得_F1405MK = False
            Exit Function
        End If

    End Function

End Class
