' Builds Oracle SQL text for the shipping-request table JYTZM and its master tables, and runs it
' either as row reads into a DataTable or as single-row updates. Every builder writes its
' statement into the shared field mstrSQL, and the public Fnc methods then pass that text to
' FncSQL_DataTable_EXEC, FncSQL_DataTable_EXEC_ADD or FncSQL_Write_Exec_No. The read filters come
' from range fields such as mintTenpoFrom/To, mlngKyakuFrom/To and mintSiireFrom/To, and the
' updates target the row named by mudtKey, so callers must set those fields before calling.
' Because mstrSQL is shared, each build must be followed by its execution before any other builder
' runs. The update methods set SENDFLAG, HDATE and EDATE, which are the same columns the read
' queries filter on, so an update changes which later reads return the row.
Option Strict Off
Option Explicit On


Imports Oracle.DataAccess.Client
Imports System.Data.OleDb


Partial Public Class ClsJYTZM


    '----使用変数宣言

    '----F0403DT参照変数宣言

#Region "出荷依頼"

#Region "再出荷取込出力(F1405MK)"

    ''' <summary>
    ''' Builds a read over an inline view J of JYTZM rows and leaves it in mstrSQL without running
    ''' it. J is outer-joined to KMF B by CCD, to SYOHN C by store and JAN, to KMF D by customer,
    ''' and to SNAME E and F through the SKUBN1 values of B and D.
    ''' </summary>
    Private Sub sub出荷取得SQL_Read_F1405MK()

        '----SQL文作成

        mstrSQL = ""
        ' mstrSQL was cleared just above, so this statement replaces any SQL left over from an
        ' earlier build.
        mstrSQL = mstrSQL & "  SELECT "
        mstrSQL = mstrSQL & "   NVL(J.JSDATE   ,0 ) AS SDATE  "              '出荷日
        mstrSQL = mstrSQL & "  ,NVL(J.JSEQ     ,0 ) AS SEQ    "              'シーケンス
        mstrSQL = mstrSQL & "  ,NVL(J.JDENP    ,0 ) AS DENP   "              '伝票番号
        mstrSQL = mstrSQL & "  ,NVL(J.JTENPO   ,0 ) AS TENPO  "              '店舗コード
        mstrSQL = mstrSQL & "  ,NVL(J.JKYAKU   ,0 ) AS KYAKU  "              '客コード
        mstrSQL = mstrSQL & "  ,NVL(J.JCCD     ,0 ) AS CCD    "              '処理コード
        mstrSQL = mstrSQL & "  ,NVL(J.JGYO     ,0 ) AS GYO    "              '行番号
        mstrSQL = mstrSQL & "  ,NVL(J.JJAN     ,0 ) AS JAN    "              'JANコード
        mstrSQL = mstrSQL & "  ,NVL(J.JKOSU    ,0 ) AS KOSU   "              '個数
        ' The list price comes from SYOHN's TEIKA and not from the view's JDKIN, so a row with no
        ' matching product gets 0.
        mstrSQL = mstrSQL & "  ,NVL(C.TEIKA    ,0 ) AS DKIN   "              '定価金額
        mstrSQL = mstrSQL & "  ,NVL(J.JUKIN    ,0 ) AS UKIN   "              '売上金額
        mstrSQL = mstrSQL & "  ,NVL(J.JUKINS   ,0 ) AS UKINS  "              '売上金額（消費税額）
        mstrSQL = mstrSQL & "  ,NVL(J.JEDATE   ,0 ) AS EDATE  "              '出荷完了日
        ' JDEKOSU is the view's alias for JYTZM.NOKOSU, and it is exposed here under the name
        ' SIKOSU.
        mstrSQL = mstrSQL & "  ,NVL(J.JDEKOSU   ,0 ) AS SIKOSU  "              '指示個数
        mstrSQL = mstrSQL & "  ,NVL(B.NM      ,' ') AS CNM "                 '処理名称
        mstrSQL = mstrSQL & "  ,NVL(C.NM      ,' ') AS JNM "                 'ＪＡＮ名称
        mstrSQL = mstrSQL & "  ,NVL(D.NM      ,' ') AS KNM "                 '客名称
        '-----------------------------------------------------------------
        mstrSQL = mstrSQL & "  ,NVL(C.BUMON   ,0  ) AS BUMON "                      '部門
        mstrSQL = mstrSQL & "  ,NVL(C.URITAX  ,0  ) AS URITAX "
        mstrSQL = mstrSQL & "  ,NVL(C.KIKAKU    ,' ') AS KIKAKU "
        mstrSQL = mstrSQL & "  ,NVL(B.SYOKAISYA ,0  ) AS SYOKAISYA "
        'ADD 2011/03/25 追加要望
        mstrSQL = mstrSQL & "  ,NVL(B.SKUBN1 ,0  ) AS CSKUBN1 "
        mstrSQL = mstrSQL & "  ,NVL(D.SKUBN1 ,0  ) AS KSKUBN1 "
        ' DECODE gives a single space when the master's SKUBN1 is 0, and otherwise gives the SNAME
        ' name. When no name row matches, or when B itself is missing and SKUBN1 is null (null
        ' does not match 0 in DECODE), NVL also falls back to a space.
        mstrSQL = mstrSQL & "  ,DECODE(B.SKUBN1, 0, ' ' ,NVL(E.NM ,' ')) AS CSKUBNNM "
        mstrSQL = mstrSQL & "  ,DECODE(D.SKUBN1, 0, ' ' ,NVL(F.NM ,' ')) AS KSKUBNNM "
        mstrSQL = mstrSQL & "  ,NVL(C.SIIRE, 0) AS SIIRE "
        '-----------------------------------------------------------------
        mstrSQL = mstrSQL & " FROM            KMF B , SYOHN C , KMF D , SNAME E , SNAME F , "
        '-----------------------------------------------------------------
        '----ベースとなるSQL文
        '-----------------------------------------------------------------
        mstrSQL = mstrSQL & " ( SELECT "
        ' Every column of the inline view is NVL'd to 0, so the outer join keys below compare
        ' numbers instead of nulls.
        mstrSQL = mstrSQL & "   NVL(Z.S_DATE  ,0 ) AS JSDATE  "             '出荷日
        mstrSQL = mstrSQL & "  ,NVL(Z.SEQ     ,0 ) AS JSEQ    "             'シーケンス
        mstrSQL = mstrSQL & "  ,NVL(Z.DENP    ,0 ) AS JDENP   "             '伝票番号
        mstrSQL = mstrSQL & "  ,NVL(Z.KYAKU   ,0 ) AS JKYAKU  "             '客コード
        mstrSQL = mstrSQL & "  ,NVL(Z.CCD     ,0 ) AS JCCD    "             '処理コード
        mstrSQL = mstrSQL & "  ,NVL(Z.GYO     ,0 ) AS JGYO    "             '行番号
        mstrSQL = mstrSQL & "  ,NVL(Z.JAN     ,0 ) AS JJAN    "             'JANコード
        mstrSQL = mstrSQL & "  ,NVL(Z.KOSU    ,0 ) AS JKOSU   "             '個数
        mstrSQL = mstrSQL & "  ,NVL(Z.NOKOSU    ,0 ) AS JDEKOSU   "             '納品個数
        mstrSQL = mstrSQL & "  ,NVL(Z.DKIN    ,0 ) AS JDKIN   "             '定価金額
        mstrSQL = mstrSQL & "  ,NVL(Z.UKIN    ,0 ) AS JUKIN   "            '売上金額
        mstrSQL = mstrSQL & "  ,NVL(Z.UKINS   ,0 ) AS JUKINS  "             '売上金額（消費税額）
        mstrSQL = mstrSQL & "  ,NVL(Z.HDATE   ,0 ) AS JHDATE  "             '配送日付
        mstrSQL = mstrSQL & "  ,NVL(Z.HADENP  ,0 ) AS JHADENP "             '配送伝票番号
        mstrSQL = mstrSQL & "  ,NVL(Z.HAGYO   ,0 ) AS JHAGYO  "             '配送行番号
        mstrSQL = mstrSQL & "  ,NVL(Z.TENPO   ,0 ) AS JTENPO  "             '店舗コード
        mstrSQL = mstrSQL & "  ,NVL(Z.EDATE   ,0 ) AS JEDATE  "             '出荷完了日
        mstrSQL = mstrSQL & " FROM JYTZM Z "
        '-----------------------------------------------------------------
        mstrSQL = mstrSQL & " WHERE "
        ' The company code is concatenated as a literal, so mintKaisya must hold a number for the
        ' SQL to parse.
        mstrSQL = mstrSQL & "       Z.KAISYA = " & mintKaisya
        ' BGYO = 0 keeps detail lines only and drops subtotal lines.
        mstrSQL = mstrSQL & "   AND Z.BGYO   =  0 "                        '小計行以外

        '-----------------------------------------------------------------
        mstrSQL = mstrSQL & "   AND Z.DELDATE = 0 "                         '削除日
        '-----------------------------------------------------------------
        If mblnUnconditionalF1405MK Then
            ' In unconditional mode the only extra test is DEDATE = 0, so sent, finished and
            ' already-processed rows are all still returned.
            mstrSQL = mstrSQL & "   AND Z.DEDATE   = 0 "
        Else
            ' A row qualifies when it is completed, or when it is neither delivered nor completed
            ' but has an NCSVDATE. For example, HDATE=0, EDATE=0, NCSVDATE>0 passes, while HDATE>0
            ' with EDATE=0 is excluded.
            mstrSQL = mstrSQL & "   AND (Z.EDATE   > 0 OR (Z.HDATE = 0 AND Z.EDATE   = 0 AND Z.NCSVDATE > 0 )) "

            ' UDATE = 0 and SENDFLAG = 0 exclude rows already processed or already marked as sent
            ' by the update methods below.
            mstrSQL = mstrSQL & "   AND Z.UDATE   = 0 "
            mstrSQL = mstrSQL & "   AND Z.SENDFLAG = 0 "                        '送信ﾌﾗｸﾞ

            '---------------------------------------------------------------
            mstrSQL = mstrSQL & "   AND Z.DEDATE   = 0 "                        '出荷日
            ' DCSVDATE = 0 limits the result to rows that have no DCSV date recorded.
            mstrSQL = mstrSQL & "   AND Z.DCSVDATE = 0 "
            mstrSQL = mstrSQL & "   AND Z.ENDFLAG  = 0 "                        '終了ﾌﾗｸﾞ
            '---------------------------------------------------------------

            mstrSQL = mstrSQL & "   AND Z.ENDFLAG = 0 "
        End If
        '-----------------------------------------------------------------
        mstrSQL = mstrSQL & "   AND Z.S_DATE BETWEEN " & mintSDateFrom & " AND " & mintSDateTo
        ' BETWEEN is inclusive at both ends. If a From value is greater than its To value, the
        ' query returns no rows.
        mstrSQL = mstrSQL & "   AND Z.DENP BETWEEN " & mintDenpFrom & " AND " & mintDenpTo
        '-----------------------------------------------------------------
        mstrSQL = mstrSQL & "   AND Z.KUBN    = 1 "                               '区分

        ' The store, JAN and customer ranges are applied inside the view, before the joins, so
        ' they cut the row set early.
        mstrSQL = mstrSQL & "   AND Z.TENPO BETWEEN " & mintTenpoFrom & " AND " & mintTenpoTo   '店舗ＣＤ
        ' The mlngKyakuFrom/To bounds are compared with Z.CCD, not with Z.KYAKU.
        mstrSQL = mstrSQL & "   AND Z.CCD   BETWEEN " & mlngKyakuFrom & " AND " & mlngKyakuTo     '客ＣＤ
        mstrSQL = mstrSQL & "   AND Z.JAN   BETWEEN " & mlngJanFrom & " AND " & mlngJanTo       'JANＣＤ

        ' The view is named J, and the outer query reads its J-prefixed aliases.
        mstrSQL = mstrSQL & " ) J "

        '-----------------------------------------------------------------


        '--- key条件
        mstrSQL = mstrSQL & " WHERE " & mintKaisya & " = B.KAISYA(+) "      '会社ｺｰﾄﾞ
        ' Oracle's (+) marks the optional side, so a J row is kept even when KMF B has no row for
        ' its CCD.
        mstrSQL = mstrSQL & " AND J.JCCD    = B.CCD(+) "                    '処理ｺｰﾄﾞ

        mstrSQL = mstrSQL & " AND " & mintKaisya & " = C.KAISYA(+) "        '会社ｺｰﾄﾞ
        mstrSQL = mstrSQL & " AND J.JTENPO  = C.TENPO(+) "                  '店舗ＣＤ
        ' SYOHN is matched by company, store and JAN together, so the same JAN at another store
        ' does not match.
        mstrSQL = mstrSQL & " AND J.JJAN    = C.CD(+) "                     'JANＣＤ

        mstrSQL = mstrSQL & " AND " & mintKaisya & " = D.KAISYA(+) "        '会社ｺｰﾄﾞ
        mstrSQL = mstrSQL & " AND J.JKYAKU  = D.CCD(+) "                    '取引先ＣＤ

        ' This range has no (+), so rows without a matching SYOHN row are dropped, because a null
        ' SIIRE fails BETWEEN.
        mstrSQL = mstrSQL & "   AND C.SIIRE   BETWEEN " & mintSiireFrom & " AND " & mintSiireTo         '取引先ＣＤ

        '--------------------------------------------------------------------
        'ADD 2011/03/25 追加要望
        mstrSQL = mstrSQL & " AND " & mintKaisya & " = E.KAISYA(+) "
        ' Both SNAME lookups use main code 91. E's sub code is B's SKUBN1 and F's sub code is D's
        ' SKUBN1.
        mstrSQL = mstrSQL & " AND 91 = E.MAIN(+) "
        mstrSQL = mstrSQL & " AND B.SKUBN1  = E.SUB(+) "
        mstrSQL = mstrSQL & " AND " & mintKaisya & " = F.KAISYA(+) "
        mstrSQL = mstrSQL & " AND 91 = F.MAIN(+) "
        mstrSQL = mstrSQL & " AND D.SKUBN1  = F.SUB(+) "
        '--------------------------------------------------------------------

    End Sub

    '------------------------------------------------------------------------------
    '   出荷取得()
    '
    '   機能：出荷依頼テーブルより該当レコードを取得する
    '   戻値：True:データ取得成功    False:データ取得失敗
    '   備考：
    '   作成：2003/09/09
    '   変更：
    '------------------------------------------------------------------------------
    Public Function Fnc出荷取得_F1407MK(ByRef dtbTable As DataTable) As Boolean

        ' Holds the return of each execution. Only -1 is treated as failure.
        Dim intRtn As Integer

        '----初期処理

        Fnc出荷取得_F1407MK = True

        ' The table is cleared once here, and up to three queries then append to it. The result
        ' holds type 1 rows, then type 2, then type 3, each only when its flag is set. With all
        ' three flags off, the method returns True and an empty table.
        dtbTable.Clear()

        '-----------------------------------------
        If mblnFlag1 Then
            '----SQL文作成
            mstrSQL = ""
            ' Type 1 reads rows that are neither completed nor delivered.
            sub出荷取得SQL_Read_F1407MK(1)

            '----SQLの実行
            intRtn = FncSQL_DataTable_EXEC_ADD(mstrSQL, dtbTable)

            '----返り値判定
            If intRtn = -1 Then        'SQL失敗の場合
                ' A failure here skips the later queries, because each later block first checks
                ' that the result is still True.
                Fnc出荷取得_F1407MK = False
            End If
        End If

        '----SQL文作成
        If Fnc出荷取得_F1407MK = True Then
            ' mblnFlag2 is tested independently, so type 2 still runs when mblnFlag1 is off.
            If mblnFlag2 Then
                mstrSQL = ""
                ' Type 2 reads rows that are delivered (HDATE > 0) but not yet completed.
                sub出荷取得SQL_Read_F1407MK(2)

                '----SQLの実行
                intRtn = FncSQL_DataTable_EXEC_ADD(mstrSQL, dtbTable)

                '----返り値判定
                If intRtn = -1 Then        'SQL失敗の場合
                    Fnc出荷取得_F1407MK = False
                End If
            End If
        End If

        ' Type 3 runs only if both earlier steps succeeded or were skipped.
        If Fnc出荷取得_F1407MK = True Then
            If mblnFlag3 Then
                mstrSQL = ""
                ' Type 3 reads completed rows (EDATE > 0), whatever their delivery date.
                sub出荷取得SQL_Read_F1407MK(3)

                '----SQLの実行
                intRtn = FncSQL_DataTable_EXEC_ADD(mstrSQL, dtbTable)

                '----返り値判定
                If intRtn = -1 Then        'SQL失敗の場合
                    ' Rows that earlier queries already appended stay in the table even though the
                    ' method returns False.
                    Fnc出荷取得_F1407MK = False
                End If
            End If
        End If


    End Function

    '------------------------------------------------------------------------------
    '   SQL_Read()
    '
    '   機能：出荷依頼テーブルから該当レコード取得するSQL文を作成
    '   備考：SQL文を作成し、mstrSQLに渡す
    '   作成：2007/11/12
    '   変更：
    '------------------------------------------------------------------------------
    Private Sub sub出荷取得SQL_Read_F1407MK(ByVal intType As Integer)

        '----SQL文作成

        mstrSQL = ""
        ' Reads JYTZM joined to product, supplier and two KMF lookups, one for the customer and
        ' one for CCD. intType adds the completion and delivery filter.
        mstrSQL = mstrSQL & "  SELECT "

        mstrSQL = mstrSQL & "   NVL(A.S_DATE  ,0  ) AS SDATE "            '出荷日
        mstrSQL = mstrSQL & "  ,NVL(A.TENPO   ,0  ) AS TENPO "            '店舗
        mstrSQL = mstrSQL & "  ,NVL(A.SEQ     ,0  ) AS SEQ "            '伝票
        mstrSQL = mstrSQL & "  ,NVL(A.GYO     ,0  ) AS GYO "            '行番字
        'get Jan code
        mstrSQL = mstrSQL & "  ,NVL(A.JAN     ,0  ) AS JAN "
        mstrSQL = mstrSQL & "  ,NVL(B.NM      ,' ') AS NAME "           '商品名カナ
        mstrSQL = mstrSQL & "  ,NVL(C.NM      ,' ') AS SNAME "          '仕入先名
        mstrSQL = mstrSQL & "  ,NVL(A.KYAKU   ,0  ) AS KYAKU "          '客CD
        mstrSQL = mstrSQL & "  ,NVL(D.NM      ,' ') AS JNAME "          '客名
        mstrSQL = mstrSQL & "  ,NVL(A.CCD     ,0  ) AS CCD   "               '発注者CD
        mstrSQL = mstrSQL & "  ,NVL(E.NM      ,' ') AS NNAME "               '発注者名
        mstrSQL = mstrSQL & "  ,NVL(B.HTDATE  ,0  ) AS HTDATE "       '返品有効期限
        ' JDATE repeats S_DATE under a second name, so both columns always carry the same value.
        mstrSQL = mstrSQL & "  ,NVL(A.S_DATE  ,0  ) AS JDATE "        '納品日
        mstrSQL = mstrSQL & "  ,NVL(A.KOSU    ,0  ) AS KOSU "          '個数
        '----
        mstrSQL = mstrSQL & "  ,NVL(A.UKIN    ,0  ) AS UKIN "          '金額
        mstrSQL = mstrSQL & "  ,NVL(A.HDATE   ,0  ) AS HDATE "         '配送日付
        mstrSQL = mstrSQL & "  ,NVL(A.EDATE   ,0  ) AS EDATE "         '完了日付

        mstrSQL = mstrSQL & "  ,NVL(B.ZKOSU   ,0  ) AS ZKOSU "         '入数

        mstrSQL = mstrSQL & "  ,NVL(A.UDATE   ,0  ) AS UDATE "         '処理日
        mstrSQL = mstrSQL & "  ,NVL(A.NCSVDATE,0  ) AS NCSVDATE "      'NCSV日付
        mstrSQL = mstrSQL & "  ,NVL(A.DCSVDATE,0  ) AS DCSVDATE "      'DMCSV日付
        mstrSQL = mstrSQL & "  ,NVL(A.SENDFLAG,0  ) AS SENDFLAG "      '送信済フラグ
        mstrSQL = mstrSQL & "  ,NVL(B.TEIKA  ,0  ) AS TEIKA "          '定価
        ' KMF appears twice: D supplies the customer name and E supplies the CCD name.
        mstrSQL = mstrSQL & " FROM JYTZM A , SYOHN B , SIIRE C , KMF D , KMF E "

        '----key条件
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       A.KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND A.BGYO   =  0 "                             '小計行以外
        mstrSQL = mstrSQL & "   AND A.DELDATE = 0 "                             '削除日
        mstrSQL = mstrSQL & "   AND A.TENPO BETWEEN " & mintTenpoFrom & " AND " & mintTenpoTo   '店舗ＣＤ
        ' As in F1405MK, the mlngKyakuFrom/To bounds are compared with the CCD column.
        mstrSQL = mstrSQL & "   AND A.CCD   BETWEEN " & mlngKyakuFrom & " AND " & mlngKyakuTo     '客ＣＤ
        mstrSQL = mstrSQL & "   AND A.JAN   BETWEEN " & mlngJanFrom & " AND " & mlngJanTo       'JANＣＤ
        ' Supplier and maker ranges test JYTZM's own SIIRE and MAKER, so these filters do not
        ' depend on the master rows existing.
        mstrSQL = mstrSQL & "   AND A.SIIRE BETWEEN " & mintSiireFrom & " AND " & mintSiireTo   'SIIRE
        mstrSQL = mstrSQL & "   AND A.MAKER BETWEEN " & mintMakerFrom & " AND " & mintMakerTo   'MAKER
        ' UDATE = 0, KOSU > 0 and SENDFLAG = 0 are common to all types. Rows with zero or negative
        ' quantity, and rows marked as sent, never appear.
        mstrSQL = mstrSQL & "AND A.UDATE = 0 "
        mstrSQL = mstrSQL & "AND A.KOSU > 0 "

        mstrSQL = mstrSQL & "AND A.SENDFLAG = 0 "

        ' The three types split unfinished rows by delivery date and add finished rows separately.
        ' Any other intType adds no state filter, so the query returns all three states together.
        Select Case intType
            Case 1
                mstrSQL = mstrSQL & "AND A.EDATE = 0 "
                mstrSQL = mstrSQL & "AND A.HDATE = 0 "
            Case 2
                mstrSQL = mstrSQL & "AND A.EDATE = 0 "
                ' Type 2 reads delivered rows with EDATE = 0.
                mstrSQL = mstrSQL & "AND A.HDATE > 0 "
            Case 3
                mstrSQL = mstrSQL & "AND A.EDATE > 0 "
        End Select

        '会社ｺｰﾄﾞ
        mstrSQL = mstrSQL & " AND " & mintKaisya & " = B.KAISYA(+) "
        '店舗ＣＤ
        mstrSQL = mstrSQL & " AND A.TENPO  = B.TENPO(+) "
        'JANＣＤ
        mstrSQL = mstrSQL & " AND A.JAN    = B.CD(+) "

        '会社ｺｰﾄﾞ
        mstrSQL = mstrSQL & " AND " & mintKaisya & " = C.KAISYA(+) "
        '取引先ＣＤ
        mstrSQL = mstrSQL & " AND A.SIIRE  = C.CD(+) "

        '会社ｺｰﾄﾞ
        mstrSQL = mstrSQL & " AND " & mintKaisya & " = D.KAISYA(+) "
        '取引先ＣＤ
        mstrSQL = mstrSQL & " AND A.KYAKU  = D.CCD(+) "

        '会社ｺｰﾄﾞ
        mstrSQL = mstrSQL & " AND " & mintKaisya & " = E.KAISYA(+) "
        '取引先ＣＤ
        mstrSQL = mstrSQL & " AND A.CCD    = E.CCD(+) "


    End Sub

#End Region

#End Region

    '------------------------------------------------------------------------------
    '   SQL_Update()
    '
    '   機能：受注データに出荷依頼中情報をセットするSQL発行
    '   備考：SQL文を作成し、mstrSQLに渡す
    '   作成：2004/3/12
    '   変更：
    '------------------------------------------------------------------------------
    Public Function Fnc受注別出荷依頼_UpDate(ByVal intTAXANBN As Integer) As Boolean

        ' The method assumes success and turns False only when the write reports failure.
        Fnc受注別出荷依頼_UpDate = True

        '----SQL文作成
        Call sub受注別出荷依頼_UpDate_SQL(intTAXANBN)

        '----SQLの実行
        If FncSQL_Write_Exec_No() Then
            '正常SQLの場合

        Else
            ' The write's result is the only failure signal this method returns.
            Fnc受注別出荷依頼_UpDate = False
        End If
    End Function
    '------------------------------------------------------------------------------
    '   SQLUpDate()
    '
    '   機能：出荷依頼テーブル更新するSQL文を作成
    '   備考：SQL文を作成し、mstrSQLに渡す
    '   作成：2004/03/12
    '   変更：
    '------------------------------------------------------------------------------
    Private Sub sub受注別出荷依頼_UpDate_SQL(ByVal intTAXANBN As Integer)

        '----SQL文作成

        mstrSQL = ""
        ' Marks one JYTZM row as sent and records its TAXANBN, together with an audit stamp.
        mstrSQL = mstrSQL & " UPDATE JYTZM SET "
        ' Now is captured once, so KOSDATE and KOSTIME come from the same instant even across
        ' midnight.
        Dim dtmNow As Date = Now
        mstrSQL = mstrSQL & "  KOSDATE = " & Format(dtmNow, "yyyyMMdd")        '更新日付
        mstrSQL = mstrSQL & " ,KOSTIME = " & Format(dtmNow, "HHmmss")          '更新時間
        mstrSQL = mstrSQL & " ,TNMTNO  = " & mintTNMTNO                     'ターミナルＩＤ
        ' Doubling single quotes keeps a quote inside the program ID from ending the SQL string
        ' literal.
        mstrSQL = mstrSQL & " ,PGMID   = '" & Replace(mstrPGMID, "'", "''") & "'"               'プログラムＩＤ
        ' Setting SENDFLAG = 1 removes the row from the F1407MK reads and from the filtered
        ' F1405MK read, since both require SENDFLAG = 0.
        mstrSQL = mstrSQL & " ,SENDFLAG = 1 "
        mstrSQL = mstrSQL & " ,TAXANBN  =  " & intTAXANBN

        '-----条件
        mstrSQL = mstrSQL & " WHERE "
        ' The company code comes from mudtKey here, while the confirmation update below uses
        ' mintKaisya. The five key columns together select a single line.
        mstrSQL = mstrSQL & "       KAISYA = " & mudtKey.intKAISYA              '会社コード
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE              '出荷日
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO               '店舗
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ                 '伝票

        ' GYO is part of the key, so only one line of the slip is updated, not the whole slip.
        mstrSQL = mstrSQL & "   AND GYO    = " & mudtKey.intGyo                 '行番号

    End Sub
    '------------------------------------------------------------------------------
    '   受注確定取得()
    '
    '   機能：出荷依頼テーブルより該当レコードを取得する
    '   戻値：True:データ取得成功    False:データ取得失敗
    '   備考：
    '   作成：2003/09/09
    '   変更：
    '------------------------------------------------------------------------------
    Public Function Fnc受注確定取得(ByRef dtbTable As DataTable) As Boolean

        ' -1 from the executor means the read failed.
        Dim intRtn As Integer

        '----初期処理

        Fnc受注確定取得 = True

        '----SQL文作成

        mstrSQL = ""
        ' The builder assigns mstrSQL directly, so the clear above is only a reset.
        sub受注確定SQL_Read()

        '----SQLの実行
        intRtn = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)

        '----返り値判定
        If intRtn = -1 Then        'SQL失敗の場合
            ' Unlike F1407MK, this method does not clear dtbTable itself before reading.
            Fnc受注確定取得 = False
        End If

    End Function

    '------------------------------------------------------------------------------
    '   SQL_Read()
    '
    '   機能：出荷依頼テーブルから該当レコード取得するSQL文を作成
    '   備考：SQL文を作成し、mstrSQLに渡す
    '   作成：2003/09/16
    '   変更：
    '------------------------------------------------------------------------------
    Private Sub sub受注確定SQL_Read()

        '----SQL文作成

        mstrSQL = " SELECT "
        ' Reads unconfirmed, unfinished, undelivered detail lines together with their product,
        ' supplier and customer names. This is the input list for confirmation.
        mstrSQL = mstrSQL & "   NVL(A.S_DATE  ,0 ) AS SDATE  "              '出荷日
        mstrSQL = mstrSQL & "  ,NVL(A.TENPO   ,0 ) AS TENPO  "              '店舗コード
        mstrSQL = mstrSQL & "  ,NVL(A.SEQ     ,0 ) AS SEQ    "              'シーケンス
        mstrSQL = mstrSQL & "  ,NVL(A.KUBN    ,0 ) AS KUBN   "              '区分
        mstrSQL = mstrSQL & "  ,NVL(A.MKUBN   ,0 ) AS MKUBN  "              '元区分
        mstrSQL = mstrSQL & "  ,NVL(A.KYAKU   ,0 ) AS KYAKU  "              '客コード
        mstrSQL = mstrSQL & "  ,NVL(A.NODATE   ,0 ) AS NODATE  "
        mstrSQL = mstrSQL & "  ,NVL(A.DENP    ,0 ) AS DENP   "              '伝票番号
        mstrSQL = mstrSQL & "  ,NVL(A.CCD     ,0 ) AS CCD    "              '処理コード
        mstrSQL = mstrSQL & "  ,NVL(A.GYO     ,0 ) AS GYO    "              '行番号
        mstrSQL = mstrSQL & "  ,NVL(A.BGYO    ,0 ) AS BGYO   "              '小計行
        mstrSQL = mstrSQL & "  ,NVL(A.TANTO   ,0 ) AS TANTO  "              '担当者
        ' SIIRE, DKIN, DKINS, IRISUU and ZKOSU come from product master E, not from JYTZM.
        mstrSQL = mstrSQL & "  ,NVL(E.SIIRE   ,0 ) AS SIIRE  "              '仕入先コード
        mstrSQL = mstrSQL & "  ,NVL(A.MAKER   ,0 ) AS MAKER  "              'メーカーコード
        mstrSQL = mstrSQL & "  ,NVL(A.BUMON   ,0 ) AS BUMON  "              '部門
        mstrSQL = mstrSQL & "  ,NVL(A.KYKSU   ,0 ) AS KYKSU  "              '強・急区分
        mstrSQL = mstrSQL & "  ,NVL(A.JAN     ,0 ) AS JAN    "              'JANコード
        mstrSQL = mstrSQL & "  ,NVL(A.MIX     ,0 ) AS MIX    "              'ミックス
        mstrSQL = mstrSQL & "  ,NVL(A.ITAK    ,0 ) AS ITAK   "              '委託集計
        mstrSQL = mstrSQL & "  ,NVL(A.TOKUBAI ,0 ) AS TOKUBAI"              '特売
        mstrSQL = mstrSQL & "  ,NVL(A.TAXKUBN ,0 ) AS TAXKUBN"              '課税区分
        mstrSQL = mstrSQL & "  ,NVL(A.KOSU    ,0 ) AS KOSU   "              '個数
        mstrSQL = mstrSQL & "  ,NVL(E.DKIN    ,0 ) AS DKIN   "              '定価金額
        mstrSQL = mstrSQL & "  ,NVL(E.DKINS   ,0 ) AS DKINS  "              '定価金額（消費税額）
        mstrSQL = mstrSQL & "  ,NVL(A.UKIN    ,0 ) AS UKIN   "              '売上金額
        mstrSQL = mstrSQL & "  ,NVL(A.UKINS   ,0 ) AS UKINS  "              '売上金額（消費税額）
        mstrSQL = mstrSQL & "  ,NVL(A.URKIN   ,0 ) AS URKIN  "              '売上原価金額
        mstrSQL = mstrSQL & "  ,NVL(A.URKINS  ,0 ) AS URKINS "              '売上原価金額（消費税額）
        ' The list-price total is the product's unit DKIN times the line quantity. For example,
        ' DKIN 500 and KOSU 3 give DKEI 1500. A missing product gives 0.
        mstrSQL = mstrSQL & "  ,NVL(E.DKIN    ,0 )*NVL(A.KOSU    ,0 ) AS DKEI   "      '定価金額（合計）
        mstrSQL = mstrSQL & "  ,NVL(E.DKINS   ,0 )*NVL(A.KOSU    ,0 ) AS DKEIS  "      '定価金額（消費税額）（合計）
        mstrSQL = mstrSQL & "  ,NVL(A.UKEI    ,0 ) AS UKEI   "              '売上金額（合計）
        mstrSQL = mstrSQL & "  ,NVL(A.UKEIS   ,0 ) AS UKEIS  "              '売上金額（消費税額）（合計）
        mstrSQL = mstrSQL & "  ,NVL(A.URKEI   ,0 ) AS URKEI  "              '売上原価金額（合計）
        mstrSQL = mstrSQL & "  ,NVL(A.URKEIS  ,0 ) AS URKEIS "              '売上原価金額（消費税額）（合計）
        mstrSQL = mstrSQL & "  ,NVL(A.NKUBN   ,0 ) AS NKUBN  "              '値引区分
        mstrSQL = mstrSQL & "  ,NVL(A.NEBK    ,0 ) AS NEBK   "              '値引き額
        mstrSQL = mstrSQL & "  ,NVL(A.NEBKS   ,0 ) AS NEBKS  "              '値引き額（消費税額）
        mstrSQL = mstrSQL & "  ,NVL(A.SKEIANBN,0 ) AS SKEIANBN"              '消費税計上按分
        mstrSQL = mstrSQL & "  ,NVL(A.MIXANBN ,0 ) AS MIXANBN"              'ミックス按分基準
        mstrSQL = mstrSQL & "  ,NVL(A.TAXANBN ,0 ) AS TAXANBN"              '売上額に対する消費税按分
        mstrSQL = mstrSQL & "  ,NVL(A.KYKSO   ,0 ) AS KYKSO  "              '出力場所単位
        mstrSQL = mstrSQL & "  ,NVL(A.KYKSO1  ,0 ) AS KYKSO1 "              '出力場所単位
        mstrSQL = mstrSQL & "  ,NVL(A.UTIME   ,0 ) AS UTIME  "              '更新時間
        mstrSQL = mstrSQL & "  ,NVL(A.ZKOSIN  ,0 ) AS ZKOSIN "              '自店CD
        mstrSQL = mstrSQL & "  ,NVL(A.HINBAN  ,0 ) AS HINBAN "              '品番コード
        mstrSQL = mstrSQL & "  ,NVL(A.COLONO  ,0 ) AS COLONO "              'カラーコード
        mstrSQL = mstrSQL & "  ,NVL(A.SIZENO  ,0 ) AS SIZENO "              'サイズNO
        mstrSQL = mstrSQL & "  ,NVL(A.KISETU  ,0 ) AS KISETU "              '季節ｺｰﾄﾞ
        mstrSQL = mstrSQL & "  ,NVL(A.SSIZE      , ' ') AS SSIZE "              'サイズ
        mstrSQL = mstrSQL & "  ,NVL(A.COLOR      , ' ') AS COLOR "              'カラー
        mstrSQL = mstrSQL & "  ,NVL(A.HADENP  ,0 ) AS HADENP "              '配送伝票番号
        mstrSQL = mstrSQL & "  ,NVL(A.HAGYO   ,0 ) AS HAGYO  "              '配送行番号
        ' LINECO and TYOKU are fixed zero columns, so every returned row starts with 0 in both.
        mstrSQL = mstrSQL & "  ,0                AS LINECO "                  'LINE色
        mstrSQL = mstrSQL & "  ,0                AS TYOKU " '直送
        mstrSQL = mstrSQL & "  ,NVL(A.KYAKU    ,0) AS KYAKU "
        mstrSQL = mstrSQL & "  ,NVL(C.NM       ,0) AS KNAME "
        mstrSQL = mstrSQL & "  ,NVL(D.NM       ,0) AS SNAME " '仕入先名
        mstrSQL = mstrSQL & "  ,NVL(E.NM       ,0) AS JNAME "
        mstrSQL = mstrSQL & "  ,NVL(E.IRISUU   ,0) AS IRISUU "
        mstrSQL = mstrSQL & "  ,NVL(E.ZKOSU    ,0) AS ZKOSU "

        ' All four tables are joined on the row's own company code, which equals mintKaisya
        ' because of the filter that follows.
        mstrSQL = mstrSQL & " FROM JYTZM A ,KMF C ,SIIRE D ,SYOHN E  "

        '----key条件
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       A.KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND A.BGYO   =  0 "                             '小計行以外
        mstrSQL = mstrSQL & "   AND A.DELDATE = 0 "                             '削除日
        ' KAKFLAG = 0, ENDFLAG = 0 and HDATE = 0 (checked next) together mean the line has not yet
        ' been confirmed by sub受注確定SQL_UpDate, which sets KAKFLAG and HDATE.
        mstrSQL = mstrSQL & "   AND A.KAKFLAG = 0 "                         '確定フラグ
        mstrSQL = mstrSQL & "   AND A.ENDFLAG = 0 "                         '完了フラグ
        mstrSQL = mstrSQL & "   AND A.HDATE   = 0 "                         '配送日付
        '----
        mstrSQL = mstrSQL & "   AND A.TENPO BETWEEN " & mintTenpoFrom & " AND " & mintTenpoTo   '店舗ＣＤ
        ' Filtering on E.SIIRE without (+) drops lines whose product master row is missing.
        mstrSQL = mstrSQL & "   AND E.SIIRE BETWEEN " & mintSiireFrom & " AND " & mintSiireTo   '取引先ＣＤ
        mstrSQL = mstrSQL & "   AND A.BUMON BETWEEN " & mintBumonFrom & " AND " & mintBumonTo   '部門ＣＤ
        mstrSQL = mstrSQL & "   AND A.KAISYA = C.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.KYAKU  = C.CCD(+) "
        mstrSQL = mstrSQL & "   AND A.KAISYA = D.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.SIIRE  = D.CD(+) "
        mstrSQL = mstrSQL & "   AND A.KAISYA = E.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.TENPO  = E.TENPO(+) "
        ' The product master is matched by company, store and JAN, as in the other queries.
        mstrSQL = mstrSQL & "   AND A.JAN    = E.CD(+) "

    End Sub

#Region "受注後処理"
    '------------------------------------------------------------------------------
    '   受注後処理()
    '
    '   機能：受注データに出荷依頼中情報をセットする
    '   戻値：True:セット成功    False:セット失敗
    '   備考：
    '   作成：2004/02/24
    '   変更：
    '------------------------------------------------------------------------------
    Public Function Fnc受注後処理(ByVal inttyoku As Integer) As Boolean

        '----SQL文作成
        Fnc受注後処理 = True

        ' mstrSQL is reset before the builder writes the confirmation update.
        mstrSQL = ""
        ' The update's target comes from mudtKey and mintKaisya, and its delivery values from
        ' gintHDATE, gintHADENP and gintHAGYO, so these must be set before this call.
        Call sub受注確定SQL_UpDate(inttyoku)

        '----SQLの実行
        If FncSQL_Write_Exec_No() Then
            '正常SQLの場合

        Else
            ' False means only that the write failed. No rollback happens here.
            Fnc受注後処理 = False
        End If
    End Function
    '------------------------------------------------------------------------------
    '   SQLUpDate()
    '
    '   機能：出荷依頼テーブル更新するSQL文を作成
    '   備考：SQL文を作成し、mstrSQLに渡す
    '   作成：2003/08/29
    '   変更：
    '------------------------------------------------------------------------------
    Private Sub sub受注確定SQL_UpDate(ByVal intTyoku As Integer)

        '----SQL文作成

        mstrSQL = " UPDATE JYTZM SET "

        ' With 0 the line is confirmed (KAKFLAG 1). With 1 it is confirmed as KAKFLAG 2, marked as
        ' sent, and given today's completion date in a single step.
        Select Case intTyoku
            Case 0
                mstrSQL = mstrSQL & "  KAKFLAG = 1 "
            Case 1
                mstrSQL = mstrSQL & "  KAKFLAG = 2 "
                mstrSQL = mstrSQL & " ,SENDFLAG = 1 "
                mstrSQL = mstrSQL & " ,EDATE = " & Format(Now, "yyyyMMdd")        '完了日付
        End Select

        ' The supplier is overwritten only when gintSiire is positive. Zero or a negative value
        ' keeps the stored one.
        If gintSiire > 0 Then
            mstrSQL = mstrSQL & " ,SIIRE = " & gintSiire
        End If
        ' HENDATE uses its own Now call, separate from the dtmNow captured below.
        mstrSQL = mstrSQL & " ,HENDATE = " & Format(Now, "yyyyMMdd")        '変更日付
        Dim dtmNow As Date = Now
        mstrSQL = mstrSQL & " ,KOSDATE = " & Format(dtmNow, "yyyyMMdd")        '更新日付
        mstrSQL = mstrSQL & " ,KOSTIME = " & Format(dtmNow, "HHmmss")          '更新時間
        mstrSQL = mstrSQL & " ,TNMTNO     = " & mintTNMTNO                  'ターミナルＩＤ
        mstrSQL = mstrSQL & " ,PGMID      = '" & Replace(mstrPGMID, "'", "''") & "'"            'プログラムＩＤ
        ' Writing HDATE moves the line between the F1407MK types, and a nonzero value removes it
        ' from the confirmation read, which requires HDATE = 0.
        mstrSQL = mstrSQL & " ,HDATE   = " & gintHDATE
        mstrSQL = mstrSQL & " ,HADENP  = " & gintHADENP
        mstrSQL = mstrSQL & " ,HAGYO   = " & gintHAGYO


        '-----条件
        mstrSQL = mstrSQL & " WHERE "
        ' The key matches one detail line, so each call confirms one row.
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya                     '会社コード
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE              '出荷日
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO               '店舗
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ                 '伝票
        mstrSQL = mstrSQL & "   AND GYO    = " & mudtKey.intGyo                 '行番号
    End Sub
#End Region

    '------------------------------------------------------------------------------
    '   確定数量取得()
    '
    '   機能：出荷依頼テーブルより該当レコードを取得する
    '   戻値：True:データ取得成功    False:データ取得失敗
    '   備考：
    '   作成：2004/06/14
    '   変更：
    '------------------------------------------------------------------------------
    Public Function Fnc確定数量取得(ByRef dtbTable As DataTable) As Boolean

        ' As in the other read methods, -1 from the executor is treated as failure.
        Dim intRtn As Integer

        '----初期処理

        Fnc確定数量取得 = True

        '----SQL文作成

        mstrSQL = ""
        ' Whatever SQL sub確定数量SQL_Read leaves in mstrSQL is the statement executed next.
        Call sub確定数量SQL_Read()

        '----SQLの実行
        intRtn = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)

        '----返り値判定
        If intRtn = -1 Then        'SQL失敗の場合
            ' Only a -1 return gives False. Any other value, including zero rows, counts as
            ' success.
            Fnc確定数量取得 = False
        End If

    End Function
End Class
