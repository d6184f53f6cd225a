' Reads the open lines of one transaction from JYTZM with store, supplier, customer and product
' names joined in, and updates single JYTZM lines either by setting a new NODATE or by stamping
' DELDATE. All three methods build their SQL in the shared mstrSQL field and filter on the company
' value in mintKaisya. The two update methods locate their row through mudtKey and stamp mstrPGMID
' and mintTNMTNO, so those fields must be filled before either update is called. Setting DELDATE
' removes a line from later results of the read method, because it only returns lines with DELDATE
' = 0.
Option Strict Off
Option Explicit On
Imports clsCommDB.ClsSQLCommon



Partial Public Class ClsJYTZM

#Region "自クラス定数定義"
#End Region

#Region "自クラス変数定義"



#End Region

#Region "F7202MK:発注残高明細検索"
        ''' <summary>
        ''' 日付検索
        ''' </summary>
        ''' <param name="dtbTable">DataTable</param>
        ''' <returns>True:正常 False:該当なし/エラー</returns>
        ''' <remarks></remarks>
        Public Function FncJYTZM_F7202MK_Get_Jytzm(ByRef dtbTable As DataTable, ByVal intSDate As Integer, ByVal intSEQ As Integer) As Boolean
            Dim intRtn As Integer       '関数戻り値
            ' The result starts as True, and only a -1 from FncSQL_DataTable_EXEC turns it to
            ' False; any other return value leaves it True.
            FncJYTZM_F7202MK_Get_Jytzm = True

            mstrSQL = ""
            mstrSQL = " SELECT "
            mstrSQL += "   NVL(A.SEQ     ,0 ) AS SEQ  "           '取引SEQ
            mstrSQL += "  ,NVL(A.GYO     ,0 ) AS GYO  "           '行
            mstrSQL += "  ,NVL(D.NM      ,' ') AS KYAKUNM "       '客先名
            mstrSQL += "  ,NVL(A.JAN     ,0  ) AS JAN "           'JANNO
            mstrSQL += "  ,NVL(E.NM      ,' ') AS JANNM "         '商品名
            mstrSQL += "  ,NVL(A.S_DATE  ,0 ) AS SDATE "          '処理日付
            mstrSQL += "  ,NVL(A.TENPO   ,0 ) AS TENPO "          '店舗
            mstrSQL += "  ,NVL(B.NM     ,' ') AS TENPONM "       '店舗名
            mstrSQL += "  ,NVL(A.DENP    ,0 ) AS DENP   "        '伝票数
            mstrSQL += "  ,NVL(A.SIIRE   ,0 ) AS SIIRE  "         '仕入先
            mstrSQL += "  ,NVL(C.NM     ,' ') AS SIIRENM "       '仕入先名
            mstrSQL += "  ,NVL(A.NOKOSU    ,0 ) AS KOSU   "      '個数
            mstrSQL += "  ,NVL(A.DKEI    ,0 ) AS DKEI   "        '計
            ' A stored NODATE of 0 or null falls back to the product's HTDATE, and to 0 if that is
            ' null too. For example, NODATE 0 with HTDATE 5 gives 5, while NODATE 3 gives 3.
            mstrSQL += "  ,DECODE(NVL(A.NODATE,0) ,0 ,NVL(E.HTDATE,0) ,NVL(A.NODATE,0)) AS NODATE  "      '入荷日付
            ' This column is the constant 0 on every row returned.
            mstrSQL += "  ,NVL(0         ,0 ) AS DELGO  "        '削除行
            mstrSQL += "  ,NVL(HDATE     ,0 ) AS HDATE  "        '発注日付
            mstrSQL += "  ,NVL(HADENP    ,0 ) AS HADENP "        '伝票
            mstrSQL += "  ,NVL(HAGYO     ,0 ) AS HAGYO  "        '行
            ' The (+) joins below make B, C and E outer joins, so a line with no matching store,
            ' supplier or product still appears, and the NVL defaults give it a blank name.
            mstrSQL += " FROM JYTZM A , TENPO B , SIIRE C , KMF D ,SYOHN E "
            mstrSQL += " WHERE "
            mstrSQL = mstrSQL & "       A.KAISYA  = " & mintKaisya
            mstrSQL += "   AND A.BGYO    = 0 "
            mstrSQL += "   AND A.DELDATE = 0 "
            mstrSQL += "   AND A.ENDFLAG  = 0 "
            mstrSQL += "   AND NCSVDATE   = 0 "
            mstrSQL += "   AND A.EDATE = 0 "
            mstrSQL += "   AND A.SENDFLAG = 0 "
            mstrSQL += "   AND A.KAISYA   = D.KAISYA(+) "
            mstrSQL += "   AND A.KYAKU    = D.CCD(+) "
            ' This condition has no (+), so lines whose customer has no KMF row, or whose BKKUBN
            ' is not 1, are dropped. In practice D acts as an inner join.
            mstrSQL += "   AND D.BKKUBN   = 1 "
            mstrSQL += "   AND A.UDATE = 0 "
            ' Together with SEQ, this narrows the result to the lines of one transaction.
            mstrSQL = mstrSQL & "   AND A.S_DATE  = " & intSDate
            mstrSQL = mstrSQL & "   AND A.SEQ     = " & intSEQ
            mstrSQL += "   AND A.KAISYA = B.KAISYA(+) "
            mstrSQL += "   AND A.TENPO  = B.CD(+) "
            mstrSQL += "   AND A.KAISYA = C.KAISYA(+) "
            mstrSQL += "   AND A.SIIRE  = C.CD(+) "
            mstrSQL += "   AND A.KAISYA = E.KAISYA(+) "
            mstrSQL += "   AND A.TENPO  = E.TENPO(+) "
            mstrSQL += "   AND A.JAN    = E.CD(+) "
            ' Sorting by SEQ and then GYO returns the lines in row order.
            mstrSQL += " ORDER BY A.SEQ , A.GYO "


            ' The rows are loaded into the DataTable that the caller passes ByRef.
            intRtn = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)
            If intRtn = -1 Then
                '該当なし
                '終了
                FncJYTZM_F7202MK_Get_Jytzm = False
                Exit Function

            End If

        End Function

#End Region


        '        ■店別予定システムマスター更新処理
        '                    ①指定された更新内容で［T_予定システム］を更新する。
        '
        '                   １）検索条件
        '                       ［T_予定システム］.SEQ=パラメータ.SEMSEQ
        '
        '                   ２）更新内容
        '                       納品予定日＝パラメータ.入荷日
        '                       変更日付＝システム日付
        '                       更新日付＝システム日付
        '                       更新時間＝システム時間
        '                       PGMＩＤ＝パラメータ.PGMID
        '                       端末ＮＯ・担当ＣＤ＝パラメータ.担当ＣＤ

        ''' <summary>
        '''店別予定システムマスター更新処理
        ''' </summary>
        ''' <param name="intDDate">納品予定日</param>
        ''' <remarks>
        ''' 指定された更新内容で［T_予定システム］を更新する
        ''' </remarks>
    Public Function FncJYTZM_DDATE_UP(ByVal intDDate As Integer) As Boolean
        ' The value set here is overwritten by the result of FncSQL_Write_Exec_No at the end.
        FncJYTZM_DDATE_UP = True

        mstrSQL = " UPDATE JYTZM SET "
        ' Once NODATE is nonzero, the read method returns it in place of the product's HTDATE.
        mstrSQL = mstrSQL & "  NODATE = " & intDDate
        'パラメータ.入荷日
        mstrSQL = mstrSQL & " ,HENDATE = " & Format(Now, "yyyyMMdd")
        ' A single captured instant supplies both KOSDATE and KOSTIME, so the date and time stamps
        ' belong to the same moment.
        Dim dtmNow As Date = Now
        mstrSQL = mstrSQL & " ,KOSDATE = " & Format(dtmNow, "yyyyMMdd")   '更新日付
        mstrSQL = mstrSQL & " ,KOSTIME = " & Format(dtmNow, "HHmmss")      '更新時間
        ' Each quote in the program ID is doubled so the value stays one SQL string literal.
        mstrSQL = mstrSQL & " ,PGMID   = '" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,TNMTNO  = " & mintTNMTNO                           'パラメータ.担当ＣＤ
        mstrSQL += " WHERE "
        ' The key comes from mudtKey, which must already identify the target line; BGYO = 0
        ' matches the condition in the read query.
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & "   AND GYO    = " & mudtKey.intGyo
        mstrSQL += "   AND BGYO   = 0 "

        FncJYTZM_DDATE_UP = FncSQL_Write_Exec_No()
    End Function


    '        ■出荷取消時の店別予定システムマスターの更新
    '                    ①指定された更新内容で［T_予定システム］を更新する。
    '
    '                   １）検索条件
    '                       ［T_予定システム］.SEQ=パラメータ.SEMSEQ
    '
    '                   ２）更新内容
    '                       削除日付＝システム日付
    '                       変更日付＝システム日付
    '                       更新日付＝システム日付
    '                       更新時間＝システム時間
    '                       PGMＩＤ＝パラメータ.PGMID
    '                       端末ＮＯ・担当ＣＤ＝パラメータ.担当ＣＤ
    ''' <summary>出荷取消時の店別予定システムマスターの更新 </summary>
    ''' <remarks></remarks>
    Public Function FncJYTZM_DELETE_UP() As Boolean
        FncJYTZM_DELETE_UP = True

        mstrSQL = " UPDATE JYTZM SET "
        ' Once DELDATE is nonzero, the read method's DELDATE = 0 filter excludes this line.
        mstrSQL = mstrSQL & "  DELDATE = " & Format(Now, "yyyyMMdd") '削除日付
        mstrSQL = mstrSQL & " ,HENDATE = " & Format(Now, "yyyyMMdd") '変更日付
        Dim dtmNow As Date = Now
        mstrSQL = mstrSQL & " ,KOSDATE = " & Format(dtmNow, "yyyyMMdd") '更新日付
        mstrSQL = mstrSQL & " ,KOSTIME = " & Format(dtmNow, "HHmmss")   '更新時間
        ' Each quote is doubled here for the same reason as in FncJYTZM_DDATE_UP.
        mstrSQL = mstrSQL & " ,PGMID   = '" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,TNMTNO  = " & mintTNMTNO                          'パラメータ.担当ＣＤ
        mstrSQL += " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & "   AND GYO    = " & mudtKey.intGyo
        mstrSQL += "   AND BGYO   = 0 "


        ' The result reflects only what FncSQL_Write_Exec_No returns; the update itself is the
        ' same key-based single-line update as in FncJYTZM_DDATE_UP.
        FncJYTZM_DELETE_UP = FncSQL_Write_Exec_No()
    End Function

End Class
