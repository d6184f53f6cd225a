' Builds Oracle SQL text for the JYTZM table and runs it for several screens: it lists rows into a
' DataTable, counts and locates slips, and stamps rows once they are processed. Every method
' writes its statement into the shared mstrSQL field and then passes it to FncSQL_DataTable_EXEC,
' fncSQL_Read_Exec or FncSQL_Write_Exec_No, so each statement must run before the next builder
' overwrites mstrSQL. Filters come from class fields (mintKaisya, the From/To pairs, mudtKey) and
' from the g-prefixed range values, and all of these must be set before the call. The read queries
' keep only rows whose flag and date columns are still zero, and the two update methods set some
' of those columns, so an updated row can drop out of the related read.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports Oracle.DataAccess.Client
Partial Public Class ClsJYTZM

    '/// 抽出条件 店No ( FROM , ( TO                                      
    '/// 抽出条件 仕入先 ( FROM , ( TO                                      
    '/// 抽出条件 部門 ( FROM , ( TO                                      
    '/// 抽出条件 ｸﾞﾙｰﾌﾟ ( FROM , ( TO                                      


    '/// SQL文

    Private Sub sub確定数量SQL_Read()
        '/// SQL文 確定数量 
        mstrSQL = " SELECT "
        ' sub確定数量SQL_Read only assembles the statement into mstrSQL and does not execute it, so
        ' whatever runs mstrSQL next runs this query. It returns one row per TENPO/JAN pair, with
        ' KOSU as the sum of NOKOSU over the confirmed rows of that pair.
        mstrSQL = mstrSQL & "   NVL(Z.ZTENPO  ,0 ) AS TENPO "
        mstrSQL = mstrSQL & "  ,NVL(Z.ZJAN    ,0 ) AS JAN   "
        mstrSQL = mstrSQL & "  ,SUM(NVL(A.NOKOSU  ,0 )) AS KOSU   "
        mstrSQL = mstrSQL & " FROM JYTZM A , "
        ' The inline view Z collects the distinct TENPO/JAN pairs that are still open (KAKFLAG,
        ' ENDFLAG and HDATE all zero) within the four From/To ranges. These pairs decide which
        ' rows the outer query returns.
        mstrSQL = mstrSQL & " ( SELECT "
        mstrSQL = mstrSQL & "     NVL(Y.TENPO  ,0  ) as ZTENPO "
        mstrSQL = mstrSQL & "    ,NVL(Y.JAN    ,0  ) as ZJAN   "
        mstrSQL = mstrSQL & "   FROM JYTZM Y "
        mstrSQL = mstrSQL & "   WHERE "
        mstrSQL = mstrSQL & "       Y.KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND Y.BGYO   =  0 "
        mstrSQL = mstrSQL & "   AND Y.DELDATE = 0 "
        mstrSQL = mstrSQL & "   AND Y.KAKFLAG = 0 "
        mstrSQL = mstrSQL & "   AND Y.ENDFLAG = 0 "
        mstrSQL = mstrSQL & "   AND Y.HDATE   = 0 "

        ' The bounds are concatenated as written, so each From must not exceed its To. If From is
        ' greater than To, BETWEEN matches nothing and the query returns no pairs.
        mstrSQL = mstrSQL & "   AND Y.TENPO BETWEEN " & mintTenpoFrom & " AND " & mintTenpoTo
        mstrSQL = mstrSQL & "   AND Y.SIIRE BETWEEN " & mintSiireFrom & " AND " & mintSiireTo
        mstrSQL = mstrSQL & "   AND Y.BUMON BETWEEN " & mintBumonFrom & " AND " & mintBumonTo
        mstrSQL = mstrSQL & "   AND Y.MAKER BETWEEN " & mintMakerFrom & " AND " & mintMakerTo

        mstrSQL = mstrSQL & "   GROUP BY Y.TENPO ,Y.JAN "
        mstrSQL = mstrSQL & " ) Z "
        mstrSQL = mstrSQL & "   WHERE "
        ' Every condition on A carries (+), so A is outer-joined to Z and a pair with no matching
        ' A rows still yields one row with A's columns null.
        mstrSQL = mstrSQL & "       A.KAISYA(+) = " & mintKaisya
        mstrSQL = mstrSQL & "   AND A.BGYO(+)   =  0 "
        mstrSQL = mstrSQL & "   AND A.DELDATE(+)= 0 "
        mstrSQL = mstrSQL & "   AND A.UDATE(+)  = 0 "
        ' EDATE > 0 limits the summed rows to confirmed ones. For example, a pair with two
        ' confirmed rows whose NOKOSU are 4 and 6 gives KOSU 10, and a pair with none gives
        ' SUM(NVL(null,0)) = 0.
        mstrSQL = mstrSQL & "   AND A.EDATE(+) > 0 "    '//確定済み 

        mstrSQL = mstrSQL & "   AND Z.ZTENPO = A.TENPO(+) "
        mstrSQL = mstrSQL & "   AND Z.ZJAN   = A.JAN(+) "

        ' Grouping on Z's columns rather than A's columns keeps exactly one output row per pair
        ' found in Z.
        mstrSQL = mstrSQL & "   GROUP BY Z.ZTENPO , Z.ZJAN "

    End Sub
    ''' <summary>
    ''' Returns False only when the executor reports -1. Any other count, including zero rows,
    ''' returns True with dtbTable filled by the executor.
    ''' </summary>
    Public Function Fnc受注結果_Data_Get(ByRef dtbTable As DataTable) As Boolean
        Dim IntRecCnt As Integer = 0
        Fnc受注結果_Data_Get = True
        '/// SQL文 
        '/// 2006/11/28  追加：INner join
        mstrSQL = ""
        ' The SELECT, FROM and WHERE pieces are built by three helpers and concatenated in this
        ' order. Each helper starts from an empty string, so the result does not depend on what
        ' mstrSQL held before.
        mstrSQL = mstrSQL + Fnc受注結果SQL_ITEM()
        mstrSQL = mstrSQL + Fnc受注結果SQL_From()
        mstrSQL = mstrSQL + Fnc受注結果SQL_WHERE()

        '/// データ取得
        IntRecCnt = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)
        ' -1 is the executor's error value. A count of 0 means the query ran and found no rows.
        If IntRecCnt = -1 Then
            '/// 読込エラー
            Fnc受注結果_Data_Get = False
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Produces only the column list. Numeric columns fall back to 0 and text columns fall back to
    ''' a single space through Coalesce, so the DataTable never receives nulls for these fields.
    ''' SNAME and KNAME come from the B and C joins built in Fnc受注結果SQL_From.
    ''' </summary>
    Private Function Fnc受注結果SQL_ITEM() As String
        '///------------------------------------------------------------
        '///  SQL Item 取得
        '/// 受注仮データＡテーブル 
        Fnc受注結果SQL_ITEM = ""

        ' The result starts with " SELECT " and each later column begins with a comma, so the
        ' order of these appends must be kept.
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " SELECT "

        '// 処理日
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & "  Coalesce(A.S_DATE   , 0   )  AS S_DATE "
        '// 店舗
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.TENPO    , 0   )  AS TENPO "
        '// SEQ
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.SEQ      , 0   )  AS SEQ "
        '// 区分
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.KUBN     , 0   )  AS KUBN "
        '// 行
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.GYO      , 0   )  AS GYO "
        '// JAN
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.JAN      , 0   )  AS JAN "
        '// 客
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.KYAKU    , 0   )  AS KYAKU "
        '// 品番
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.HINBAN   ,' '  )  AS HINBAN "
        '// カラー
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.COLOR    ,' '  )  AS COLOR "
        '// 売上金
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.UKIN     , 0   )  AS UKIN "
        '// 受注数量
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.KOSU     , 0   )  AS KOSU "
        '// 確定数量
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.DEKOSU   , 0   )  AS DEKOSU "
        '// 確定日
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.DEDATE   , 0   )  AS DEDATE "
        '// 商品名
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(B.NM       ,' '  )  AS SNAME "
        '// 客名
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(C.NM       ,' '  )  AS KNAME "
        '// 訂正日付
        Fnc受注結果SQL_ITEM = Fnc受注結果SQL_ITEM & " ,Coalesce(A.UDATE    , 0   )  AS UDATE "

    End Function
    ''' <summary>
    ''' Both joins are LEFT JOINs, so every JYTZM row passing the WHERE clause is returned even when
    ''' SYOHN or KMF has no match. The missing names then become ' ' through the Coalesce calls in
    ''' the column list.
    ''' </summary>
    Private Function Fnc受注結果SQL_From() As String
        '///------------------------------------------------------------
        '/// 2006/11/28 追加
        '/// SQL From hen                                                
        Fnc受注結果SQL_From = ""

        ' The SYOHN join compares B.TENPO with the literal 0, so the item name always comes from
        ' the TENPO 0 rows of SYOHN, whatever the order's own TENPO is.
        Fnc受注結果SQL_From = Fnc受注結果SQL_From & " FROM JYTZM A "
        '/// 商品マスタＢテーブル 
        Fnc受注結果SQL_From = Fnc受注結果SQL_From & "  LEFT JOIN  SYOHN B  ON A.KAISYA = B.KAISYA " & _
                                    " AND 0 = B.TENPO AND  A.JAN = B.CD "
        '/// 客名 
        Fnc受注結果SQL_From = Fnc受注結果SQL_From & "  LEFT JOIN  KMF   C  ON A.KAISYA = C.KAISYA " & _
                                    " AND A.CCD   = C.CCD "

    End Function
    ''' <summary>
    ''' Adds a condition for each range only when it differs from its full-range sentinel pair. An
    ''' equal start and end gives "=", and anything else gives BETWEEN.
    ''' </summary>
    Private Function Fnc受注結果SQL_WHERE() As String
        '///------------------------------------------------------------
        '/// SQL where                                                

        '/// 会社コード
        Fnc受注結果SQL_WHERE = ""
        ' The KAISYA and DELDATE conditions are always present, so the optional conditions below
        ' can all begin with AND.
        Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & " WHERE A.KAISYA = " & mintKaisya
        '/// 削除日
        Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & "   AND A.DELDATE = 0 "
        '/// 取引区分
        If gintKubn_S = 0 And gintKubn_E = 99 Then
            '/// スルー
        Else
            ' For example, gintKubn_S = 0 and gintKubn_E = 99 adds nothing. S = E = 3 adds "AND
            ' A.KUBN = 3". S = 2 and E = 5 adds "AND A.KUBN BETWEEN 2 AND 5".
            If gintKubn_S = gintKubn_E Then
                Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & "   AND A.KUBN =  " & gintKubn_S
            Else
                Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & "   AND A.KUBN BETWEEN " & gintKubn_S & " AND " & gintKubn_E
            End If
        End If
        '/// 有効性のチェック
        Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & "   AND A.MKUBN IN( 0,1 ) "
        '/// 店舗
        If gintTenpo_S = 0 And gintTenpo_E = 9999 Then
            '/// スルー
        Else
            ' The store range uses the same pattern, with 0 to 9999 as the pair that adds no
            ' condition.
            If gintTenpo_S = gintTenpo_E Then
                Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & "   AND A.TENPO =  " & gintTenpo_S
            Else
                Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & "   AND A.TENPO  BETWEEN " & gintTenpo_S & " AND " & gintTenpo_E
            End If
        End If
        '/// 処理日付
        If gintSDate_S = 0 And gintSDate_E = 99999999 Then
            '/// スルー
        Else
            ' The processing date uses 0 to 99999999 as its no-filter pair. A range such as 0 to
            ' 50 is not that pair, so it still produces a BETWEEN condition.
            If gintSDate_S = gintSDate_E Then
                Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & "   AND A.S_DATE =  " & gintSDate_S
            Else
                Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & "   AND A.S_DATE  BETWEEN " & gintSDate_S & " AND " & gintSDate_E
            End If
        End If
        '/// 客
        If glngKmf_S = 0 And glngKmf_E = 9999999999999 Then
            '/// スルー
        Else
            ' The KYAKU and JAN ranges are held in the glng variables and use 0 to 9999999999999
            ' as their no-filter pair.
            If glngKmf_S = glngKmf_E Then
                Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & "   AND A.KYAKU =  " & glngKmf_S
            Else
                Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & "   AND A.KYAKU  BETWEEN " & glngKmf_S & " AND " & glngKmf_E
            End If
        End If
        '/// 商品
        If glngSyohn_S = 0 And glngSyohn_E = 9999999999999 Then
            '/// スルー
        Else
            ' A single value here matches exactly one JAN with "=", and a range becomes BETWEEN.
            If glngSyohn_S = glngSyohn_E Then
                Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & "   AND A.JAN =  " & glngSyohn_S
            Else
                Fnc受注結果SQL_WHERE = Fnc受注結果SQL_WHERE & "   AND A.JAN  BETWEEN " & glngSyohn_S & " AND " & glngSyohn_E
            End If
        End If
    End Function

    ''' <summary>
    ''' Loads the rows still awaiting processing for one store (gintTenpo_S) and one JAN
    ''' (glngSYOHN), ordered by SEQ and GYO. Returns False only when the executor reports -1.
    ''' </summary>
    Public Function FncJYTZM_F7208MK_Get(ByRef dtbTable As DataTable) As Boolean
        '///========================================================================
        '/// 在庫テーブルデータの読込(F7208MK)
        '/// KEY : 会社No,    処理日付,   伝票区分 , 行区分 , 客区分,    
        '///       客コード , 仕入先コード , JAN
        '///========================================================================
        Dim intRecCnt As Integer

        '/// SQL文 F7208MK 用　未入力文の読込
        FncJYTZM_F7208MK_Get = True
        mstrSQL = ""
        mstrSQL = " SELECT "
        '/// fd    
        mstrSQL = mstrSQL & "   NVL(A.SEQ     ,0  )  AS SEQ "       '// SEQ
        mstrSQL = mstrSQL & "  ,NVL(A.GYO     ,0  )  AS GYO "       '// 行
        mstrSQL = mstrSQL & "  ,NVL(A.KYAKU   ,0  )  AS KYAKU "     '// 客
        mstrSQL = mstrSQL & "  ,NVL(D.NM      ,' ')  AS KYAKUNM "  '//客名称
        mstrSQL = mstrSQL & "  ,NVL(A.CCD     ,0  )  AS CCD "       ' 仕入先
        mstrSQL = mstrSQL & "  ,NVL(E.NM      ,' ')  AS CCDNM "    '//仕入先名称
        mstrSQL = mstrSQL & "  ,NVL(A.DENP    ,0  )  AS DENP "     '// 伝票番号
        mstrSQL = mstrSQL & "  ,NVL(A.JAN     ,0  )  AS JAN "      '// JAN
        mstrSQL = mstrSQL & "  ,NVL(B.NM      ,' ')  AS JANNM "    '//商品名
        mstrSQL = mstrSQL & "  ,NVL(A.KOSU    ,0  )  AS KOSU "    '//数量
        ' UPGO is a constant 0 column, so each returned row starts with that field cleared for the
        ' screen.
        mstrSQL = mstrSQL & "  ,NVL(0         ,0  )  AS UPGO "    '//確定フラグ
        '// 伝票項目
        mstrSQL = mstrSQL & "  ,NVL(A.S_DATE  ,0  )  AS SDATE "    '// 処理日付
        mstrSQL = mstrSQL & "  ,NVL(A.TENPO   ,0  )  AS TENPO "    '// 店舗
        ' The comma join with (+) conditions below makes B, D and E outer joins, so rows without a
        ' name match still appear with ' ' names. KMF appears twice, once as D for KYAKU and once
        ' as E for CCD.
        mstrSQL = mstrSQL & " FROM JYTZM A , SYOHN B , KMF D , KMF E"
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       A.KAISYA  = " & mintKaisya                        '//会社
        mstrSQL = mstrSQL & "   AND A.BGYO    = 0 "                                  ' // データ区分
        mstrSQL = mstrSQL & "   AND A.DELDATE = 0 "                                  ' // 削除日
        mstrSQL = mstrSQL & "   AND A.KOSU     > 0 "
        mstrSQL = mstrSQL & "   AND A.ENDFLAG  = 0 "                                  ' // 印字済みＦ
        mstrSQL = mstrSQL & "   AND A.UDATE    = 0 "                                  '// 訂正日
        mstrSQL = mstrSQL & "   AND A.EDATE    = 0 "                                  '// 発注確定日
        mstrSQL = mstrSQL & "   AND A.DCSVDATE = 0 "                                  '// 発注デー作成日付 
        ' Only gintTenpo_S is used here, so gintTenpo_E has no effect on this query.
        mstrSQL = mstrSQL & "   AND A.TENPO    = " & gintTenpo_S
        mstrSQL = mstrSQL & "   AND A.JAN      = " & glngSYOHN
        ' The (+) marks on B, D and E keep JYTZM rows whose lookups find nothing.
        mstrSQL = mstrSQL & "   AND A.KAISYA = B.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.TENPO  = B.TENPO(+) "
        mstrSQL = mstrSQL & "   AND A.JAN    = B.CD(+) "
        mstrSQL = mstrSQL & "   AND A.KAISYA = D.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.KYAKU  = D.CCD(+) "
        mstrSQL = mstrSQL & "   AND A.KAISYA = E.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.CCD    = E.CCD(+) "
        mstrSQL = mstrSQL & " ORDER BY SEQ , GYO "
        ' mstrSQL is passed to the executor immediately, before any other method can overwrite it.
        intRecCnt = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)

        ' 0 rows is still success. Only -1 sets the result to False.
        If intRecCnt <> -1 Then
            '/// エラー以外
            FncJYTZM_F7208MK_Get = True
        Else
            '/// エラー
            FncJYTZM_F7208MK_Get = False
            Exit Function
        End If

    End Function
    ''' <summary>
    ''' Marks one JYTZM row as handled: ENDFLAG becomes 1, DCSVDATE becomes today's yyyyMMdd, and
    ''' KOSU becomes 0. Since FncJYTZM_F7208MK_Get requires ENDFLAG = 0, DCSVDATE = 0 and KOSU &gt;
    ''' 0, the updated row no longer appears in that read. The row is chosen by mudtKey, so mudtKey
    ''' must hold the target row's key before the call.
    ''' </summary>
    Public Function FncJYTZM_F7208MK_UP_Row(ByVal Row As DataRow) As Boolean
        '///========================================================================
        '/// 在庫テーブルの更新（F7208MK)
        '///========================================================================

        '/// 初期化
        FncJYTZM_F7208MK_UP_Row = True

        mstrSQL = " UPDATE JYTZM SET "
        mstrSQL = mstrSQL & "  ENDFLAG  = 1 "                   ' // 印字済みＦ
        ' Format with "yyyyMMdd" produces an eight-digit number that is written without quotes
        ' into the numeric column.
        mstrSQL = mstrSQL & " ,DCSVDATE = " & Format(Now, "yyyyMMdd")    '発注データ作成日付 
        mstrSQL = mstrSQL & " ,KOSU     = 0 "
        mstrSQL = mstrSQL & " ,HENDATE = " & Format(Now, "yyyyMMdd")
        ' KOSDATE and KOSTIME both take the same captured dtmNow, so the pair describes a single
        ' moment.
        Dim dtmNow As Date = Now
        mstrSQL = mstrSQL & " ,KOSDATE = " & Format(dtmNow, "yyyyMMdd")
        mstrSQL = mstrSQL & " ,KOSTIME = " & Format(dtmNow, "HHmmss")
        ' Single quotes inside mstrPGMID are doubled, so the text stays inside one SQL string
        ' literal.
        mstrSQL = mstrSQL & " ,PGMID   = '" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,TNMTNO  = " & mintTNMTNO
        mstrSQL = mstrSQL & " WHERE "
        ' KAISYA plus the four mudtKey parts and BGYO = 0 form the row key, so at most the
        ' matching rows for that key are changed.
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & "   AND GYO    = " & mudtKey.intGyo
        mstrSQL = mstrSQL & "   AND BGYO   = 0 "
        ' The result is True or False as reported by FncSQL_Write_Exec_No.
        FncJYTZM_F7208MK_UP_Row = FncSQL_Write_Exec_No()

    End Function

    ''' <summary>
    ''' Lists rows that have a NODATE but no DEDATE and have not had either CSV date stamped. The
    ''' list is ordered by KYAKU, CCD, NODATE, SEQ and GYO, so rows for the same KYAKU and CCD are
    ''' adjacent. Returns False only when the executor reports -1.
    ''' </summary>
    Public Function FncJYTZM_F7203MK_Get(ByRef dtbTable As DataTable) As Boolean
        '///========================================================================
        '/// 注文確認テーブルデータの読込(F7203MK)
        '/// KEY : 会社No,    処理日付,   伝票区分 , 行区分 , 客区分,    
        '///       客コード , 仕入先コード , JAN
        '///========================================================================
        Dim intRecCnt As Integer

        '/// SQL文 F7203MK 用　未入力文の読込
        FncJYTZM_F7203MK_Get = True
        mstrSQL = ""
        mstrSQL = " SELECT "
        '/// fd    
        mstrSQL = mstrSQL & "   NVL(A.KYAKU   ,0  )  AS KYAKU "        '// 客
        mstrSQL = mstrSQL & "  ,NVL(D.NM      ,' ')  AS KYAKUNM "     '//客名称
        mstrSQL = mstrSQL & "  ,NVL(A.CCD     ,0  )  AS CCD "          ' 仕入先
        mstrSQL = mstrSQL & "  ,NVL(E.NM      ,' ')  AS CCDNM "      '//仕入先名称
        mstrSQL = mstrSQL & "  ,NVL(A.NODATE   ,0  )  AS NODATE  "   '//納品日
        mstrSQL = mstrSQL & "  ,NVL(A.JAN     ,0  )  AS JAN    "  '// JAN
        mstrSQL = mstrSQL & "  ,NVL(B.NM      ,' ')  AS JANNM  "   '//商品名
        mstrSQL = mstrSQL & "  ,NVL(A.NOKOSU    ,0  )  AS KOSU   "     ' 残数
        '// エラーアイテム
        mstrSQL = mstrSQL & "  ,NVL(A.SEQ     ,0 )   AS SEQ  "
        ' MEMO, KOMENTO and DELGO are constants ('入力', a single space and 1), so each row starts
        ' with these same values for the screen.
        mstrSQL = mstrSQL & "  ,'入力'  AS MEMO  "
        mstrSQL = mstrSQL & "  ,' '   AS KOMENTO "
        '// 行
        mstrSQL = mstrSQL & "  ,NVL(A.GYO     ,0 )   AS GYO  "
        '// 削除チェック
        mstrSQL = mstrSQL & "  ,NVL(1         ,0 )   AS DELGO  "
        '// 伝票項目
        mstrSQL = mstrSQL & "  ,NVL(A.DENP    ,0 )   AS DENP   "
        mstrSQL = mstrSQL & "  ,NVL(A.TENPO   ,0 )   AS TENPO  "
        mstrSQL = mstrSQL & "  ,NVL(A.S_DATE  ,0 )   AS SDATE  "
        ' As in the F7208MK read, D and E are two outer-joined copies of KMF, looked up by KYAKU
        ' and by CCD.
        mstrSQL = mstrSQL & " FROM JYTZM A , SYOHN B , KMF D , KMF E"
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       A.KAISYA  = " & mintKaisya                          '//会社
        mstrSQL = mstrSQL & "   AND A.BGYO    = 0 "                                     '// データ区分
        mstrSQL = mstrSQL & "   AND A.DELDATE = 0 "                                     '// 削除日
        ' Setting NCSVDATE through FncJYTZM_EDATE_UP with a nonzero date removes a row from this
        ' read, because NCSVDATE must be 0 here.
        mstrSQL = mstrSQL & "   AND A.SENDFLAG  = 0 "                                     ' // 送信済みＦ
        mstrSQL = mstrSQL & "   AND A.ENDFLAG  = 0 "                                   '// 印字済みＦ
        mstrSQL = mstrSQL & "   AND A.NODATE   > 0 "
        mstrSQL = mstrSQL & "   AND A.DEDATE   = 0 "
        mstrSQL = mstrSQL & "   AND A.NCSVDATE = 0 "                                    '// 納品データ作成日付
        mstrSQL = mstrSQL & "   AND A.DCSVDATE = 0 "                                    '// 仮発注データ作成日付
        '/// 仕入先順
        mstrSQL = mstrSQL & "   AND A.TENPO   BETWEEN " & gintTenpo_S & " AND " & gintTenpo_E
        ' NODATE is filtered with the gintSDate_S and gintSDate_E range values, so those values
        ' bound the NODATE column in this query.
        mstrSQL = mstrSQL & "   AND A.NODATE   BETWEEN " & gintSDate_S & " AND " & gintSDate_E
        ' The KYAKU bounds come from mlngKyakuFrom and mlngKyakuTo, not from the glngKmf range
        ' used by the order-result query.
        mstrSQL = mstrSQL & "   AND A.KYAKU   BETWEEN " & mlngKyakuFrom & " AND " & mlngKyakuTo
        mstrSQL = mstrSQL & "   AND A.KAISYA = B.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.TENPO  = B.TENPO(+) "
        mstrSQL = mstrSQL & "   AND A.JAN    = B.CD(+) "
        mstrSQL = mstrSQL & "   AND A.KAISYA = D.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.KYAKU  = D.CCD(+) "
        mstrSQL = mstrSQL & "   AND A.KAISYA = E.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.CCD    = E.CCD(+) "
        ' The ORDER BY names refer to the output aliases, so KOSU here is NOKOSU and SDATE is
        ' S_DATE.
        mstrSQL = mstrSQL & " ORDER BY KYAKU , CCD , NODATE , SEQ , GYO "
        intRecCnt = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)

        If intRecCnt <> -1 Then
            '/// エラー以外
            FncJYTZM_F7203MK_Get = True
        Else
            '/// エラー
            FncJYTZM_F7203MK_Get = False
            Exit Function
        End If

    End Function
    ''' <summary>
    ''' Despite its name, this method sets NCSVDATE to intDDate and NODATE to intNODate on the row
    ''' identified by mudtKey, and it also stamps the change date, time, PGMID and TNMTNO. mudtKey
    ''' must be loaded before the call.
    ''' </summary>
    Public Function FncJYTZM_EDATE_UP(ByVal intDDate As Integer, ByVal intNODate As Integer) As Boolean
        '///========================================================================
        '/// 在庫テーブルの更新
        '///========================================================================

        '/// 初期化
        FncJYTZM_EDATE_UP = True

        mstrSQL = " UPDATE JYTZM SET "
        ' Both values are written as numbers without quotes. A nonzero intDDate takes the row out
        ' of the F7203MK read and the F7202MK slip count.
        mstrSQL = mstrSQL & " NCSVDATE = " & intDDate
        mstrSQL = mstrSQL & " ,NODATE = " & intNODate
        mstrSQL = mstrSQL & " ,HENDATE = " & Format(Now, "yyyyMMdd")
        Dim dtmNow As Date = Now
        mstrSQL = mstrSQL & " ,KOSDATE = " & Format(dtmNow, "yyyyMMdd")
        mstrSQL = mstrSQL & " ,KOSTIME = " & Format(dtmNow, "HHmmss")
        mstrSQL = mstrSQL & " ,PGMID   = '" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,TNMTNO  = " & mintTNMTNO
        ' The key matches FncJYTZM_F7208MK_UP_Row exactly: KAISYA, the four mudtKey parts and BGYO
        ' = 0.
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & "   AND GYO    = " & mudtKey.intGyo
        mstrSQL = mstrSQL & "   AND BGYO   = 0 "
        ' The result is the success flag returned by FncSQL_Write_Exec_No.
        FncJYTZM_EDATE_UP = FncSQL_Write_Exec_No()

    End Function

    ''' <summary>
    ''' Returns the number of distinct slips (S_DATE, TENPO, SEQ groups) in the given ranges that
    ''' are still open. It returns 0 when the reader yields no row and -1 when the read fails.
    ''' </summary>
    Public Function FncF7202MK_Denp_Count() As Integer
        '///=====================================================================================
        '///  F7202MKの画面クリア後、次に入力する伝票番号データを取得する(１伝票一行)
        '///   処理：画面初期化  対象：指定伝票
        '///=====================================================================================

        FncF7202MK_Denp_Count = -1

        mstrSQL = ""
        ' COUNT(*) over the grouped inline view counts slips, not lines. For example, one slip
        ' with three GYO lines counts as 1.
        mstrSQL = mstrSQL & " SELECT COUNT(*) FROM "
        mstrSQL = mstrSQL & " ( SELECT "
        mstrSQL = mstrSQL & "    SEQ "
        mstrSQL = mstrSQL & "  FROM JYTZM "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND TENPO   BETWEEN " & gintTenpo_S & " AND " & gintTenpo_E                  '//  店 (from         to  )
        mstrSQL = mstrSQL & "   AND S_DATE  BETWEEN " & gintSDate_S & " AND " & gintSDate_E                  '//処理日付 (from         to  )
        mstrSQL = mstrSQL & "   AND SEQ     BETWEEN " & gintDenp_S & " AND " & gintDenp_E                  '//伝票番号 (from           to  )
        '/// 204用
        mstrSQL = mstrSQL & "   AND ENDFLAG  = 0 "
        mstrSQL = mstrSQL & "   AND NCSVDATE   = 0 "
        mstrSQL = mstrSQL & "   AND EDATE = 0 "
        mstrSQL = mstrSQL & "   AND UDATE = 0 "
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        ' Grouping by all three key parts keeps the same SEQ on different dates or stores counted
        ' as separate slips.
        mstrSQL = mstrSQL & "   GROUP BY S_DATE , TENPO, SEQ )"

        ' On success the result is read from mdrdMate. A COUNT query normally returns one row.
        If fncSQL_Read_Exec() = True Then
            With mdrdMate
                If .Read Then
                    ' The count is in column 0 and is converted with CInt.
                    FncF7202MK_Denp_Count = CInt(.Item(0)) '// 件数を返す
                Else
                    ' A query that runs but returns no row is reported as 0, which keeps it
                    ' distinct from the -1 error value.
                    FncF7202MK_Denp_Count = 0
                End If
            End With
        Else
            FncF7202MK_Denp_Count = -1
        End If
        ' The reader is closed whenever it exists, whether the read succeeded or failed, so the
        ' next read can reuse mdrdMate.
        If Not (mdrdMate Is Nothing) Then mdrdMate.Close()

    End Function
    ''' <summary>
    ''' Copies S_DATE and SEQ from the first open row returned into mudtKey, where the update
    ''' methods and later reads pick them up. When no row matches, mudtKey is left unchanged and the
    ''' result is still True, so callers should check FncF7202MK_Denp_Count first.
    ''' </summary>
    Public Function FncF7202MK_Denp_Get() As Boolean
        '///=====================================================================================
        '/// 未入力伝票がある場合は、処理日付・伝票Ｎｏを取得する
        '///=====================================================================================

        '/// 処理日付・伝票Ｎｏを取得する
        FncF7202MK_Denp_Get = True
        mstrSQL = ""
        mstrSQL = mstrSQL & " SELECT "
        mstrSQL = mstrSQL & "    S_DATE AS SDATE , SEQ AS SEQ "
        mstrSQL = mstrSQL & "  FROM JYTZM "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND TENPO   BETWEEN " & gintTenpo_S & " AND " & gintTenpo_E                  '//  店 (from         to  )
        mstrSQL = mstrSQL & "   AND S_DATE  BETWEEN " & gintSDate_S & " AND " & gintSDate_E                  '//処理日付 (from         to  )
        mstrSQL = mstrSQL & "   AND SEQ     BETWEEN " & gintDenp_S & " AND " & gintDenp_E                  '//伝票番号 (from           to  )
        '/// 204用
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        mstrSQL = mstrSQL & "   AND ENDFLAG  = 0 "
        mstrSQL = mstrSQL & "   AND NCSVDATE   = 0 "
        mstrSQL = mstrSQL & "   AND EDATE = 0 "
        mstrSQL = mstrSQL & "   AND UDATE = 0 "
        ' The query has no ORDER BY, so the row that supplies the key is whichever one the
        ' database returns first.
        If fncSQL_Read_Exec() = True Then
            With mdrdMate
                ' Only one Read is made, so any later matching rows are ignored.
                If .Read Then
                    '///========================= 20060904
                    mudtKey.intS_DATE = .Item("SDATE")
                    '///=========================
                    mudtKey.intSEQ = .Item("SEQ")
                End If
            End With
        Else
            ' False means the read failed. It does not mean that no slip was found.
            FncF7202MK_Denp_Get = False
        End If
        If Not (mdrdMate Is Nothing) Then mdrdMate.Close()

    End Function
    ''' <summary>
    ''' Loads the lines of one provisional order, matched by HDATE = intHDate and HADENP =
    ''' intHADENP, ordered by SEQ and GYO. Returns False only when the executor reports -1.
    ''' </summary>
    Public Function FncJYTZM_F7202MK_Get_Hacyu(ByRef dtbTable As DataTable,
                                             ByVal intHDate As Integer, ByVal intHADENP As Integer) As Boolean
        '///========================================================================
        '/// 発注前伝票の読込(1)
        '///========================================================================
        Dim intRecCnt As Integer

        '/// SQL文 F7202MK 用　未入力文の読込
        FncJYTZM_F7202MK_Get_Hacyu = True
        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "   NVL(A.SEQ     ,0 ) AS SEQ  "
        mstrSQL = mstrSQL & "  ,NVL(A.GYO     ,0 ) AS GYO  "
        mstrSQL = mstrSQL & "  ,NVL(D.NM      ,' ') AS KYAKUNM "    '//客名称
        mstrSQL = mstrSQL & "  ,NVL(A.JAN     ,0  ) AS JAN "        '// JAN
        mstrSQL = mstrSQL & "  ,NVL(E.NM      ,' ') AS JANNM  "     '// 商品名
        mstrSQL = mstrSQL & "  ,NVL(A.S_DATE  ,0 ) AS SDATE "      '// 処理日付
        mstrSQL = mstrSQL & "  ,NVL(A.TENPO   ,0 ) AS TENPO "      '// 店舗
        mstrSQL = mstrSQL & "  ,NVL(B.NM     ,' ') AS TENPONM "        '// 店舗名
        mstrSQL = mstrSQL & "  ,NVL(A.DENP    ,0 ) AS DENP   "     '// 伝票番号
        mstrSQL = mstrSQL & "  ,NVL(A.SIIRE   ,0 ) AS SIIRE  "     '// 仕入先
        mstrSQL = mstrSQL & "  ,NVL(C.NM     ,' ') AS SIIRENM "      '// 仕入先名
        mstrSQL = mstrSQL & "  ,NVL(A.KOSU    ,0 ) AS KOSU   "    '//数量
        mstrSQL = mstrSQL & "  ,NVL(A.DKEI    ,0 ) AS DKEI   "    '//欠品数量
        ' DECODE takes SYOHN's HTDATE when the row's NODATE is null or 0, and otherwise keeps
        ' NODATE. For example, NODATE 0 with HTDATE 7 gives 7, and NODATE 9 gives 9.
        mstrSQL = mstrSQL & "  ,DECODE(NVL(A.NODATE,0) ,0 ,NVL(E.HTDATE,0) ,NVL(A.NODATE,0)) AS NODATE  "
        mstrSQL = mstrSQL & "  ,NVL(0         ,0 ) AS DELGO  " '// 削除チェック
        mstrSQL = mstrSQL & "  ,NVL(HDATE     ,0 ) AS HDATE  "   '// 仮発注日付
        mstrSQL = mstrSQL & "  ,NVL(HADENP    ,0 ) AS HADENP "
        mstrSQL = mstrSQL & "  ,NVL(HAGYO     ,0 ) AS HAGYO  "
        mstrSQL = mstrSQL & " FROM JYTZM A , TENPO B , SIIRE C , KMF D ,SYOHN E "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       A.KAISYA  = " & mintKaisya                          '//会社
        mstrSQL = mstrSQL & "   AND A.BGYO    = 0 "                                     '// データ区分
        mstrSQL = mstrSQL & "   AND A.DELDATE = 0 "                                     '// 削除日
        mstrSQL = mstrSQL & "   AND A.ENDFLAG  = 0 "                                    '// 印字済みＦ
        mstrSQL = mstrSQL & "   AND NCSVDATE   = 0 "                                    '// 納品データ作成日付
        mstrSQL = mstrSQL & "   AND A.EDATE = 0 "                                      '// 発注確定日付
        mstrSQL = mstrSQL & "   AND A.SENDFLAG = 0 "                                   '// 発注送信日時
        '///納品不能区分..KYAKU
        mstrSQL = mstrSQL & "   AND A.KAISYA   = D.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.KYAKU    = D.CCD(+) "
        ' This condition on D has no (+), so a row whose KYAKU finds no KMF match has D.BKKUBN
        ' null and is excluded. Only rows whose KMF entry has BKKUBN = 1 are returned.
        mstrSQL = mstrSQL & "   AND D.BKKUBN   = 1 "   '//納品不能客
        mstrSQL = mstrSQL & "   AND A.UDATE = 0 "                                    '// 訂正日付
        ' Both provisional-order keys are compared for equality, so the caller must pass the exact
        ' HDATE and HADENP of the order to load.
        mstrSQL = mstrSQL & "   AND A.HDATE  = " & intHDate                    '仮発注日付
        mstrSQL = mstrSQL & "   AND A.HADENP = " & intHADENP                           '// 仮発注伝票番号
        mstrSQL = mstrSQL & "   AND A.KAISYA = B.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.TENPO  = B.CD(+) "
        mstrSQL = mstrSQL & "   AND A.KAISYA = C.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.SIIRE  = C.CD(+) "
        mstrSQL = mstrSQL & "   AND A.KAISYA = E.KAISYA(+) "
        mstrSQL = mstrSQL & "   AND A.TENPO  = E.TENPO(+) "
        mstrSQL = mstrSQL & "   AND A.JAN    = E.CD(+) "
        ' Sorting on A's columns keeps the lines in slip and line order.
        mstrSQL = mstrSQL & " ORDER BY A.SEQ , A.GYO "
        intRecCnt = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)

        If intRecCnt <> -1 Then
            '/// エラー以外
            FncJYTZM_F7202MK_Get_Hacyu = True
        Else
            '/// エラー
            FncJYTZM_F7202MK_Get_Hacyu = False
            Exit Function
        End If

    End Function


End Class
